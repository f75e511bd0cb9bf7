' A DataGrid subclass that reroutes keyboard and mouse input. Arrow and page keys are left to the
' grid's own navigation, while every other command key is reported through GridKeyDown and treated
' as consumed. A left button release selects the whole row under the pointer. A left press detects
' double clicks itself, from a stored timestamp and a toggle flag, and then raises
' GridMouseDblClick with the hit row and the current column. Exceptions in each handler go to
' CatchError.
Option Explicit On
Option Strict On

Imports ErrorHandler.ErrorHandler
Imports System.Windows.Forms

Public Class clsRouteGrid
    Inherits DataGrid

    Public Event GridKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Event GridKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Event GridMouseDblClick(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal Row As Integer, ByVal Col As Integer)
    Public Event GridAction(ByVal strAction As String)

    Dim GridDblClick As Boolean = False
    Dim GridClickTime As Date

    ''' <summary>
    ''' Returning True marks the key as consumed; returning False passes it on to the grid's normal
    ''' handling.
    ''' </summary>
    Protected Overloads Overrides Function ProcessCmdKey(ByRef Msg As Message, ByVal KeyData As System.Windows.Forms.Keys) As Boolean
        Dim bpacman As Boolean = True
        Try
            Select Case KeyData
                ' KeyData includes modifiers, so a combination such as Shift+Down does not match
                ' here and is raised as GridKeyDown.
                Case CType(Keys.Left, System.Windows.Forms.Keys), System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Next, System.Windows.Forms.Keys.Prior, System.Windows.Forms.Keys.Down, System.Windows.Forms.Keys.Up
                    bpacman = False
            End Select

            If bpacman Then RaiseEvent GridKeyDown(Me, New KeyEventArgs(KeyData))

            Return bpacman
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Function

    Overloads Sub ResetSelection()
        Try
            MyBase.ResetSelection()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub clsRouteGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Try
            Dim myHit As Integer = Me.HitTest(e.X, e.Y).Row

            If myHit >= 0 Then

                ' Pressing on a row other than the current one clears any earlier multi-row
                ' selection.
                If myHit <> Me.CurrentCell.RowNumber Then Me.ResetSelection()

                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' The first click finds GridClickTime at Date.MinValue, so the flag becomes
                    ' False. A second click 200 ms later, with a 500 ms system limit, toggles the
                    ' flag to True and raises the event. A third click within the limit toggles it
                    ' back, so a triple click raises the event once.
                    If Now.Subtract(GridClickTime).TotalMilliseconds > SystemInformation.DoubleClickTime Then
                        GridDblClick = False
                    Else
                        GridDblClick = Not GridDblClick
                    End If
                    GridClickTime = Now

                    If GridDblClick Then
                        ' The column comes from CurrentCell, not from the hit test.
                        Dim myCol As Integer = Me.CurrentCell.ColumnNumber

                        RaiseEvent GridMouseDblClick(Me, e, myHit, myCol)

                    End If


                    'here we manage the mouse doubleclick
                End If
            End If

        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub clsRouteGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then

                Dim myHit As Integer = Me.HitTest(e.X, e.Y).Row
                If myHit >= 0 Then
                    ' Select highlights the whole row.
                    Me.Select(myHit)
                End If
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub


End Class
