''' <summary>
''' Resolves two typed waypoint ids to NAV numbers, then shows the airways through each point and
''' the airways they share. Leaving either waypoint box resolves that id through the NAV data
''' helper. When several entries match, the user picks one in a selection dialog. FindAwy then fills
''' the two airway labels and FindCommonAwy intersects them. The labels are shared state:
''' FindCommonAwy reads only their text, so it must run after FindAwy. A number of zero marks an id
''' that is empty, unknown or not chosen.
''' </summary>
Public Class frmCommonAwy

    Private Sub txtWayp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtWayp1.KeyDown, txtWayp2.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                ' Pressing Enter moves focus forward through the tab order, which raises Leave on
                ' this box and so runs the lookup.
                SelectNextControl(CType(sender, TextBox), True, True, True, False)
                ' Marking the key handled stops the box from processing Enter itself.
                e.Handled = True
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub txtWayp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWayp1.Leave, txtWayp2.Leave
        Try
            Dim waypId As TextBox
            Dim name As String
            waypId = CType(sender, TextBox)
            name = waypId.Name
            ' The sender's name decides which number box gets the result; both labels and the
            ' common list are then rebuilt, whichever box was left.
            Select Case name
                Case txtWayp1.Name
                    txtWayp1Number.Text = FindWaypointNumber(waypId.Text).ToString
                Case txtWayp2.Name
                    txtWayp2Number.Text = FindWaypointNumber(waypId.Text).ToString
            End Select
            FindAwy()
            FindCommonAwy()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 for an empty id, an id with no match, a cancelled selection or a caught error,
    ''' since the Integer keeps its default; one match is looked up directly and several go to the
    ''' selection dialog.
    ''' </summary>
    Public Function FindWaypointNumber(ByVal NavId As String) As Integer
        Dim NavNumber As Integer
        Dim NavCount As Integer
        Try
            If NavId <> "" Then
                NavCount = GetNAVCountFromNavId(NavId)
                Select Case NavCount
                    Case 0
                        NavNumber = 0
                    Case 1
                        NavNumber = GetNAVNumberFromNavId(NavId)
                    Case Else
                        NavNumber = SelectNavNumber(NavId)
                End Select
            End If
            Return NavNumber
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Function


    Private Function GetNAVNumberFromNavId(ByVal navId As String) As Integer
        Return SelnoTix.Domain.ASNAV.NAVDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet).GetNAVNumberFromNavId(navId)
    End Function

    Private Function GetNAVCountFromNavId(ByVal NavId As String) As Integer
        Return SelnoTix.Domain.ASNAV.NAVDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet).GetNAVCountFromNavId(NavId)
    End Function

    Private Function GetNAVAwyFromNavNumber(ByVal navNumber As Integer) As String
        Return SelnoTix.Domain.ASNAV.NAVDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet).GetAirwaysFromPointId(navNumber)
    End Function

    Public Sub FindAwy()
        Try
            lblAwys1.Text = ""
            If txtWayp1.Text <> "" Then
                ' Zero means the id did not resolve, and the label stays empty.
                If IsNumeric(txtWayp1Number.Text) AndAlso txtWayp1Number.Text <> 0 Then
                    lblAwys1.Text = GetNAVAwyFromNavNumber(txtWayp1Number.Text)
                End If
            End If
            lblAwys2.Text = ""
            If txtWayp2.Text <> "" Then
                ' As above, IsNumeric is checked first so that AndAlso keeps non-numeric text out
                ' of the numeric comparison with zero.
                If IsNumeric(txtWayp2Number.Text) AndAlso txtWayp2Number.Text <> 0 Then
                    lblAwys2.Text = GetNAVAwyFromNavNumber(txtWayp2Number.Text)
                End If
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Public Sub FindCommonAwy()
        Dim awy1 As String = ""
        Dim awy2 As String = ""
        Dim awy As String
        Dim commonAwy As String = ""
        Try
            txtCommonAwy.Text = ""
            awy1 = lblAwys1.Text
            awy2 = lblAwys2.Text
            ' Airway lists are slash-delimited; an empty or bare "/" list on either side leaves
            ' nothing to intersect.
            If awy1 = "" Or awy1 = "/" Or awy2 = "" Or awy2 = "/" Then
                txtCommonAwy.Text = ""
            Else
                ' Example: "/A1/B2/" and "/B2/C3/" split to "", "A1", "B2", ""; only B2 appears as
                ' "/B2/" in the second list, so commonAwy becomes "B2/" and then "/B2/".
                Dim ar() As String = awy1.Split("/")
                For Each awy In ar
                    If awy <> "" Then
                        ' A match needs slashes on both sides in the second list, so B2 does not
                        ' match inside B23.
                        If awy2.IndexOf("/" & awy & "/") >= 0 Then
                            commonAwy += awy & "/"
                        End If
                    End If
                Next
            End If
            ' With no shared airway, commonAwy is empty here and becomes "/"; otherwise the
            ' leading slash restores the delimited form.
            If commonAwy <> "/" Then
                commonAwy = "/" & commonAwy
            End If
            txtCommonAwy.Text = commonAwy
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Function SelectNavNumber(ByVal NavId As String) As Integer
        Dim FormSelNav As New frmSelectNav
        Try
            FormSelNav.SetNAVCycle(PPSData.FastroutingData.StartData.NAVDataSet)
            ' The dialog opens at this form's position, and its Result must be positive for the
            ' choice to count; otherwise 0 is returned.
            FormSelNav.Location = Me.Location
            FormSelNav.PtId = NavId
            FormSelNav.Message = "More than one NAV aid matches the Id: " & NavId & vbCrLf & "Please select the correct NAV item"
            If (FormSelNav.ShowDialog = Windows.Forms.DialogResult.OK) AndAlso FormSelNav.Result > 0 Then
                Return FormSelNav.Result
            Else
                Return 0
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        Finally
            ' Finally disposes the dialog even after a Return, since a form shown with ShowDialog
            ' is not disposed when it closes.
            FormSelNav.Dispose()
        End Try
    End Function
End Class
