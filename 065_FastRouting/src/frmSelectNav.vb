' Lets the user choose one navaid among all those sharing the identifier in PtId, and returns its
' point id in Result, or 0 on cancel. The caller must supply the nav data set through SetNAVCycle
' and set PtId before the form loads, and an empty PtId leaves the list empty. FillListBox queries
' the data set and adds each navaid's display text to the list box. NavList keeps the matching
' point ids at the same index, so the OK handler can map the selected row back to its id.
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.NavigationDatabase.Interfaces
Imports PPSData
Imports ErrorHandler.ErrorHandler
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces

Public Class frmSelectNav
    Public Result As Integer
    Public PtId As String
    Private NavList As New List(Of Integer) 'used to save the ftn values for the NAV in ListBox
    Private m_NAVDataSet As SelnoTix.Domain.ASInterfaces.EntityInterfaces.INAVDataSet
    Public WriteOnly Property Message() As String
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

    Private ReadOnly Property NAVCycle As SelnoTix.Domain.ASInterfaces.EntityInterfaces.INAVDataSet
        Get
            ' Throws when SetNAVCycle was not called, and the error surfaces through FillListBox's
            ' CatchError.
            If m_NAVDataSet Is Nothing Then
                Throw New Exception("NAVCycle not set in " & Name)
            End If
            Return m_NAVDataSet
        End Get
    End Property

    Private Sub frmSelectNav_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If PtId <> "" Then
                FillListBox()
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try

    End Sub
    Public Sub SetNAVCycle(NAVCycle As SelnoTix.Domain.ASInterfaces.EntityInterfaces.INAVDataSet)
        m_NAVDataSet = NAVCycle
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            ' With no row selected, SelectedIndex is -1 and the lookup throws, landing in the
            ' Catch.
            Result = NavList(ListBox1.SelectedIndex)
            Me.Close()
        Catch ex As Exception
            CatchError(ex)
            ' Resetting DialogResult to None after an error keeps a modal dialog from closing on
            ' this click.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End Try
    End Sub

    Private Sub FillListBox()
        Dim NavDataList As IEnumerable(Of IPoint)
        Dim NavText As String
        Try
            NavDataList = LoadAllNAVFromSQL(PtId)
            For Each item As IPoint In NavDataList
                NavText = NAVDataHelper.GetNavaidString(item)
                NavList.Add(item.PointId)
                ListBox1.Items.Add(NavText)
            Next
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' 0 marks cancellation for the caller.
            Result = 0
            Me.Close()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        Try
            btnOk.PerformClick()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub ListBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox1.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                btnOk.PerformClick()
            ElseIf e.KeyCode = Keys.Escape Then
                btnCancel.PerformClick()
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub
    Public Function LoadAllNAVFromSQL(ByVal Identifier As String) As IEnumerable(Of IPoint)
        Try
            Return NAVDataHelper.Instance(NAVCycle).LoadAllNavaidsByIdentifier(Identifier, True)
        Catch ex As Exception
            ' Rethrows with the form's name as the message and the original error as the inner
            ' exception, so callers can see where the load failed.
            Throw New Exception("frmSelectNav", ex)
        End Try
    End Function
End Class
