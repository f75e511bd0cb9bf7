' Shows a message-box-style dialog that asks the user to confirm sending one or more cancel
' messages. The caller sets CNLList, Buttons and optionally Title before showing the form. On Load
' the title, icon, buttons and label text are set up in that order, and the starting height is
' saved so the form grows only once. Each CNLList entry is passed through a web-service helper,
' and the results are listed in the label. The button handlers set DialogResult and close the
' form, which is how the caller gets the answer.
Imports System.Text

Public Class TELREREXConfirmCNL

    ''' <summary>
    ''' Messages keyed by an integer command. SetLabelText replaces this dictionary with the
    ''' helper-converted strings, so after Load it holds the converted text.
    ''' </summary>
    Public CNLList As Dictionary(Of Integer, String)
    ''' <summary>
    ''' MsgBoxStyle flags that combine a button set with an optional icon. SetImage and SetButtons
    ''' test them bit by bit.
    ''' </summary>
    Public Buttons As MsgBoxStyle
    Public Title As String = ""
    ''' <summary>
    ''' Height captured at Load before any growth. SetLabelText enlarges the form only while Height
    ''' still equals this value.
    ''' </summary>
    Private pOrigHeight As Integer
    Private Sub TELREREXConfirmCNL_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Must be captured before SetLabelText runs, because that call may already enlarge the
            ' form.
            Me.pOrigHeight = Me.Height
            SetTitel()
            SetImage()
            SetButtons()
            SetLabelText()
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message is the full text of the
            ' original, stack trace included.
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub SetTitel()
        Try
            If Me.Title = "" Then Me.Title = Application.ProductName
            Me.Text = Me.Title
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub SetImage()
        Try
            Me.PictureBox1.Visible = True
            ' Order matters because the flags share bits: Exclamation (48) contains Question (32)
            ' and Critical (16), so it must be tested first. Example: Buttons = YesNo Or Question
            ' = 36; 36 And 64 = 0, 36 And 48 = 32, then 36 And 32 = 32, so the question icon is
            ' shown.
            If (Me.Buttons And MsgBoxStyle.Information) = MsgBoxStyle.Information Then
                Me.PictureBox1.Image = System.Drawing.SystemIcons.Information.ToBitmap
            ElseIf (Me.Buttons And MsgBoxStyle.Exclamation) = MsgBoxStyle.Exclamation Then
                Me.PictureBox1.Image = System.Drawing.SystemIcons.Exclamation.ToBitmap
            ElseIf (Me.Buttons And MsgBoxStyle.Question) = MsgBoxStyle.Question Then
                Me.PictureBox1.Image = System.Drawing.SystemIcons.Question.ToBitmap
            ElseIf (Me.Buttons And MsgBoxStyle.Critical) = MsgBoxStyle.Critical Then
                Me.PictureBox1.Image = System.Drawing.SystemIcons.Error.ToBitmap
            Else
                Me.PictureBox1.Image = Nothing
                Me.PictureBox1.Visible = False
            End If
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub SetButtons()
        Try
            ' Tested from the widest bit pattern down: RetryCancel (5) contains YesNo (4) and
            ' OkCancel (1), and YesNoCancel (3) contains AbortRetryIgnore (2). Example: 36 And 5 =
            ' 4, which is not 5, so 36 falls through to YesNo and gets Yes/No buttons.
            If (Me.Buttons And MsgBoxStyle.RetryCancel) = MsgBoxStyle.RetryCancel Then
                Me.Button1.Text = "&Retry"
                AddHandler Me.Button1.Click, AddressOf ButtonRetryClick
                Me.Button2.Text = "&Cancel"
                AddHandler Me.Button2.Click, AddressOf ButtonCancelClick
            ElseIf (Me.Buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
                Me.Button1.Text = "&Yes"
                AddHandler Me.Button1.Click, AddressOf ButtonYesClick
                Me.Button2.Text = "&No"
                AddHandler Me.Button2.Click, AddressOf ButtonNoClick
            ElseIf (Me.Buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
                ' The exception is not swallowed here; it propagates through the Throw below and
                ' out of Load.
                Throw New Exception("This style is not supported by the TELREREXConfirmCNL messagebox")
            ElseIf (Me.Buttons And MsgBoxStyle.AbortRetryIgnore) = MsgBoxStyle.AbortRetryIgnore Then
                Throw New Exception("This style is not supported by the TELREREXConfirmCNL messagebox")
            ElseIf (Me.Buttons And MsgBoxStyle.OkCancel) = MsgBoxStyle.OkCancel Then
                Me.Button1.Text = "&OK"
                AddHandler Me.Button1.Click, AddressOf ButtonOkClick
                Me.Button2.Text = "&Cancel"
                AddHandler Me.Button2.Click, AddressOf ButtonCancelClick
            ElseIf (Me.Buttons And MsgBoxStyle.OkOnly) = 0 Then
                Me.Button2.Text = "&OK"
                AddHandler Me.Button2.Click, AddressOf ButtonOkClick
                Me.Button1.Visible = False
            Else
                Me.Button1.Text = "&OK"
                AddHandler Me.Button1.Click, AddressOf ButtonOkClick
                Me.Button2.Text = "&Cancel"
                AddHandler Me.Button2.Click, AddressOf ButtonCancelClick
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
#Region "Cancel"

    ''' <summary>
    ''' Public entry point that lets the caller rebuild the label after changing CNLList.
    ''' </summary>
    Public Sub SetLabel()
        SetLabelText()
    End Sub
    Private Sub SetLabelText()
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim TempString As String = ""
            Dim IMSCommand As Integer
            Dim TempITFS As New Dictionary(Of Integer, String)

            ' Each message is converted by the helper together with its command key, and the
            ' result keeps the same key.
            For Each IMSCommand In Me.CNLList.Keys
                Dim CNLstring = Me.CNLList.Item(IMSCommand)
                TempString = New SelnoTix.Foundation.ASWebServices.Helpers.TELREREXServiceReferenceHelper().GetNONICAOCancelstring(CNLstring, IMSCommand)
                TempITFS.Add(IMSCommand, TempString)
            Next
            ' Replacing the dictionary means later calls pass these converted strings to the
            ' helper again.
            Me.CNLList = TempITFS

            Dim sb As New StringBuilder()
            Dim ITFS As Integer
            For Each ITFS In Me.CNLList.Keys
                sb.AppendLine(Me.CNLList.Item(ITFS))
            Next
            ' Example: with 8 entries and the form still at its original height, both the form and
            ' the label grow by (8 - 5) * 25 = 75 pixels. With 5 or fewer entries the size is left
            ' unchanged.
            If Me.Height = Me.pOrigHeight Then
                If Me.CNLList.Count > 5 Then
                    Me.Height = Me.Height + (Me.CNLList.Count - 5) * 25
                    Me.LabelText.Height = Me.LabelText.Height + (Me.CNLList.Count - 5) * 25
                End If
            End If

            ' With an empty dictionary neither branch runs, and the label keeps its previous text.
            If (Me.CNLList.Count > 1) Then
                Me.LabelText.Text = String.Format("Are you sure you want to send these messages: {0}{0}{1}", vbCrLf, sb.ToString)
            ElseIf (Me.CNLList.Count = 1) Then
                Me.LabelText.Text = String.Format("Are you sure you want to send this message: {0}{0}{1}", vbCrLf, sb.ToString)
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub chkUseICAOFormat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseICAOFormat.CheckedChanged
        ' Rebuilds the label whenever the checkbox is toggled. The height check above stops the
        ' form from growing again.
        SetLabelText()
    End Sub

#End Region

#Region "Click"
    Private Sub ButtonOkClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' DialogResult is set before Close so that ShowDialog returns this value to the
            ' caller.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub ButtonCancelClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub ButtonYesClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Yes
            Me.Close()
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub ButtonNoClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.DialogResult = Windows.Forms.DialogResult.No
            Me.Close()
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub ButtonIgnoreClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Ignore
            Me.Close()
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub ButtonAbortClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Me.Close()
        Catch ignore As Exception
        End Try
    End Sub
    Private Sub ButtonRetryClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Retry
            Me.Close()
        Catch ignore As Exception
        End Try
    End Sub
#End Region

End Class
