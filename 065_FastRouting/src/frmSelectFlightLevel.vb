' Shows a checkable list of flight levels and lets the user pick one, reporting it through
' CurrentFL and CurrentIndex. The load handler fills the list from one of three level lists,
' chosen by the cruise table code, and ticks the entry equal to the preset CurrentFL. A pick comes
' from ticking an item, typing three digits or pressing Enter, and each path ends in cmdOk's
' click, which parses the level back out of the item text. The Loading flag stops the check events
' raised while the list is filled from confirming a choice.
Imports ErrorHandler.ErrorHandler
Imports PPSData
Imports PPSData.FastroutingData
Imports PPSData.CruiseTableHandler

Public Class frmSelectFlightLevel

    Public CurrentFL As Integer
    Public CurrentIndex As Integer
    ''' <summary>
    ''' Cleared in the load handler's Finally block, so it is cleared even when filling the list
    ''' fails.
    ''' </summary>
    Private Loading As Boolean = True
    ''' <summary>
    ''' Holds the digits typed so far. Typing 3, 5 and 0 gives "350", which SelectFL matches against
    ''' "FL 350". Any non-digit key empties it.
    ''' </summary>
    Private KeyPressFL As String

    Private Sub frmSelectFlightLevel_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            Select Case e.KeyChar
                Case "0"c To "9"c
                    KeyPressFL += e.KeyChar
                    If KeyPressFL.Length = 3 Then
                        SelectFL(KeyPressFL)
                        KeyPressFL = ""
                    End If
                    e.Handled = True
                Case Else
                    KeyPressFL = ""
            End Select
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub SelectFL(ByVal FL As String)
        Try
            If Not Loading Then
                Dim Found As Boolean = False
                For Each item As ListViewItem In ListView1.Items
                    ' Every other item is unchecked, so at most one stays checked. Checking the
                    ' match raises ItemCheck, which also runs the OK click.
                    If item.Text = "FL " & FL Then
                        Found = True
                        item.Checked = True
                        CurrentIndex = item.Index
                        ' The string is converted implicitly to Integer, so "350" becomes 350.
                        CurrentFL = FL
                    Else
                        item.Checked = False
                    End If
                Next
                If Found Then
                    cmdOk.PerformClick()
                End If
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub frmSelectFlightLevel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Nothing gives 0 for an Integer. Only adjacent duplicates are skipped, so a list 290,
        ' 290, 310 shows two entries.
        Dim Last As Integer = Nothing
        Dim NewItem As ListViewItem
        Dim FLListToUse As List(Of Integer)

        Select Case CurrentCruiseTable
            Case "R"
                FLListToUse = FastroutingData.RouteData.FLListRVSM
            Case "Z"
                FLListToUse = FastroutingData.RouteData.FLListZZ
            Case Else
                FLListToUse = FastroutingData.RouteData.FLList
        End Select

        Try
            ListView1.CheckBoxes = True
            ListView1.View = View.List

            For Each FL As Integer In FLListToUse
                If FL <> Last Then
                    NewItem = ListView1.Items.Add("FL " & FL.ToString)
                    ' Checking here raises ItemCheck, which records CurrentIndex, while Loading
                    ' keeps OK from being clicked.
                    If FL = CurrentFL Then
                        NewItem.Checked = True
                    Else
                        NewItem.Checked = False
                    End If
                End If
                Last = FL
            Next
            ListView1.Focus()
        Catch ex As Exception
            CatchError(ex)
        Finally
            Loading = False
        End Try
    End Sub

    Private Sub ListView1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView1.ItemCheck
        Try
            ' ItemCheck runs before the state changes. The unchecks done by Uncheckall arrive as
            ' Unchecked, so they do not re-enter this branch.
            If e.NewValue = CheckState.Checked Then
                CurrentIndex = e.Index
                Uncheckall()
                If Not Loading Then
                    cmdOk.PerformClick()
                End If
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub Uncheckall()
        Try
            For Each item As ListViewItem In ListView1.CheckedItems
                If item.Index <> CurrentIndex Then
                    item.Checked = False
                End If
            Next
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub ListView1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyUp
        Try
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                cmdOk.PerformClick()
            ElseIf e.KeyCode = Keys.Escape Then
                cmdCancel.PerformClick()
                e.Handled = True
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Try
            ' For example, "FL 350" becomes " 350", which converts implicitly to 350. If
            ' CurrentIndex is outside the list, the error goes to CatchError.
            CurrentFL = Replace(ListView1.Items.Item(CurrentIndex).Text, "FL", "")
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub
    Protected Overrides Function ProcessKeyMessage( _
                                ByRef m As System.Windows.Forms.Message) _
    As Boolean
        ' Returning False reports every key message sent to the form itself as unhandled, without
        ' running the base processing.
        Return False
    End Function

End Class
