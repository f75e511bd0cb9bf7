''' <summary>
''' Dialog for entering the id of a NAV item, or optionally an airport, to find, with keyboard
''' shortcuts for its buttons. Load reads the two public flags to set the prompt, the title and
''' whether the find-and-select button shows, so they must be set before the form first loads. The
''' button row is then laid out to match.
''' </summary>
Public Class frmFindNAV
    Public AllowAptSearch As Boolean = True
    Public AllowFindAndSelect As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmFindNAV_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            ' Escape cancels, Ctrl+Enter runs find-and-select and plain Enter runs find.
            If e.KeyCode = Keys.Escape Then
                btnCancel.PerformClick()
            ElseIf e.KeyCode = Keys.Enter Then
                If e.Control Then
                    btnFindSel.PerformClick()
                Else
                    btnFind.PerformClick()
                End If
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub frmFindNAV_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim BTNINTERVAL As Integer = 20
        Try
            If AllowAptSearch Then
                Me.Label1.Text = "Input Id of NAV or APT item to find"
                Me.Text = "Find NAV/APT item"
            Else
                Me.Label1.Text = "Input Id of NAV item to find"
                Me.Text = "Find NAV item"
            End If
            If AllowFindAndSelect Then
                btnFindSel.Visible = True
                btnCancel.Left = btnFindSel.Left - btnFind.Width - BTNINTERVAL
                btnFind.Left = btnFindSel.Left + btnFindSel.Width + BTNINTERVAL
            Else
                btnFindSel.Visible = False
                ' Without the middle button the pair is centred on the form: for Width 300, Cancel
                ' width 75 and gap 20, Cancel starts at 65 and Find at 160.
                btnCancel.Left = (Width / 2) - btnCancel.Width - (BTNINTERVAL / 2)
                btnFind.Left = (Width / 2) + (BTNINTERVAL / 2)
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub
End Class
