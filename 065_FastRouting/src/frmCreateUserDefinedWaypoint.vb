' Lets the user enter or edit a waypoint position as degrees, minutes and seconds with hemisphere
' letters, together with identifier, ICAO area, name, frequency and VarDeg text boxes. On load, a
' Pos supplied beforehand is split into the coordinate boxes, with seconds rounded to the nearest
' minute. On OK, Validatefields runs Pos_Validating over the form's text boxes. If any box fails,
' the form stays open; otherwise Pos is replaced by a new position built from the boxes. Pos
' therefore carries both the starting value and the result.
Imports SelnoTix.Legacy.Navigation.clsPosition.PositionFormats
Imports SelnoTix.Legacy.Navigation.clsPosition.PositionParts


Public Class frmCreateUserDefinedWaypoint
    ''' <summary>
    ''' Set before the form loads to prefill the coordinates; if it is left Nothing, the boxes keep
    ''' their designer values. The form only reads the object passed in and replaces the field with
    ''' a new instance on OK.
    ''' </summary>
    Public Pos As SelnoTix.Legacy.Navigation.clsPosition

    Private Sub frmCreateUserDefinedWaypoint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            If Not Pos Is Nothing Then
                ' The DDMM latitude text is read by position: characters 0-1 are degrees, 2-3
                ' minutes, 4-5 seconds and 6 the hemisphere letter. The text is rebuilt from Pos
                ' for each field.
                LatDeg.Text = Pos.ToString(DDMM, Latitude).Substring(0, 2)
                LatMin.Text = Pos.ToString(DDMM, Latitude).Substring(2, 2)
                LatSec.Text = Pos.ToString(DDMM, Latitude).Substring(4, 2)
                'round off to nearest minute
                If CInt(LatSec.Text) < 30 Then
                    LatSec.Text = "00"
                ElseIf CInt(LatSec.Text) >= 30 Then
                    LatMin.Text = CInt(LatMin.Text) + 1
                    ' CInt plus one turns "06" into "7", so a single digit is padded back to two
                    ' characters.
                    If LatMin.Text.Length = 1 Then
                        LatMin.Text = "0" & LatMin.Text
                    ElseIf LatMin.Text = "60" Then
                        LatMin.Text = "00"
                        LatDeg.Text = CInt(LatDeg.Text) + 1
                    End If
                    LatSec.Text = "00"
                End If
                cmbNS.Text = Pos.ToString(DDMM, Latitude).Substring(6, 1)

                ' Longitude degrees take three digits, which moves minutes to index 3, seconds to
                ' index 5 and the E/W letter to index 7.
                LonDeg.Text = Pos.ToString(DDMM, Longitude).Substring(0, 3)
                LonMin.Text = Pos.ToString(DDMM, Longitude).Substring(3, 2)
                LonSec.Text = Pos.ToString(DDMM, Longitude).Substring(5, 2)
                'round off to nearest minute
                If CInt(LonSec.Text) < 30 Then
                    LonSec.Text = "00"
                ElseIf CInt(LonSec.Text) >= 30 Then
                    LonMin.Text = CInt(LonMin.Text) + 1
                    If LonMin.Text.Length = 1 Then
                        LonMin.Text = "0" & LonMin.Text
                    ElseIf LonMin.Text = "60" Then
                        LonMin.Text = "00"
                        LonDeg.Text = CInt(LonDeg.Text) + 1
                    End If
                    ' Only a degree value that rounded up to 181 is wrapped; for example, 180 deg
                    ' 59 min 30 s becomes 0 deg 00 min.
                    If LonDeg.Text = "181" Then
                        LonDeg.Text = "0"
                    End If
                    LonSec.Text = "00"
                End If
                cmbEW.Text = Pos.ToString(DDMM, Longitude).Substring(7, 1)
            End If
        Catch ex As Exception
            ' Boxes filled before the error keep their values.
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' Resetting DialogResult to None keeps the form from closing with invalid values, and
            ' ErrorProvider1 marks the failing box.
            If Not Validatefields() Then
                Me.DialogResult = Windows.Forms.DialogResult.None
            Else

                ' The sign is dropped from the degrees. Hemisphere comes from the combos: N/S is
                ' passed as text, and W negates the whole longitude, so 0 degrees west stays west.
                Dim LatDeg As String = Me.LatDeg.Text.Replace("-", "")
                Dim LonDeg As String = Me.LonDeg.Text.Replace("-", "")
                ' Both branches call the constructor identically, so E/W changes only the sign
                ' applied afterwards. The CInt calls rely on Validatefields having accepted every
                ' coordinate box.
                If cmbEW.Text = "E" Then
                    Pos = New SelnoTix.Legacy.Navigation.clsPosition(CInt(LatDeg), CInt(LatMin.Text), CInt(LatSec.Text), CInt(LonDeg), CInt(LonMin.Text), CInt(LonSec.Text), cmbNS.Text)
                Else

                    Pos = New SelnoTix.Legacy.Navigation.clsPosition(CInt(LatDeg), CInt(LatMin.Text), CInt(LatSec.Text), CInt(LonDeg), CInt(LonMin.Text), CInt(LonSec.Text), cmbNS.Text)
                    Pos.Longitude = -Pos.Longitude
                End If
            End If

        Catch ex As Exception
            ' If parsing or construction throws, Pos keeps the value it had before the click.
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the given box passes, so valdationerror holds True for valid input. sender
    ''' is cast to TextBox. A box whose name matches none of the fields below returns True
    ''' unchecked.
    ''' </summary>
    Private Function Pos_Validating(ByVal sender As Object) As Boolean
        Dim valdationerror As Boolean = True

        Try
            Dim txtBox As Windows.Forms.TextBox = sender
            If txtBox.Name = LatDeg.Name Or txtBox.Name = LatMin.Name Or txtBox.Name = LatSec.Name Or _
               txtBox.Name = LonDeg.Name Or txtBox.Name = LonMin.Name Or txtBox.Name = LonSec.Name Then
                If txtBox.Text = "" Then
                    ErrorProvider1.SetError(txtBox, "Missing input. Field must have a value")
                    valdationerror = False
                ElseIf Not IsNumeric(txtBox.Text) Then
                    ErrorProvider1.SetError(txtBox, "Value must be numeric, eg. 30")
                    valdationerror = False
                ElseIf CDbl(txtBox.Text) - CInt(txtBox.Text) <> 0 Then
                    ErrorProvider1.SetError(txtBox, "Value must be a whole number, eg. 30")
                    valdationerror = False
                End If
                ' The range checks run even when a check above has failed. An empty or non-numeric
                ' box makes CInt throw here, and after the Catch the function ends returning
                ' False.
                If txtBox.Name = LatDeg.Name Then
                    If CInt(txtBox.Text) > 90 Or CInt(txtBox.Text) < -90 Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    End If
                ElseIf txtBox.Name = LatMin.Name Then
                    ' At plus or minus 90 degrees no minutes are allowed, so 90 deg 00 min passes
                    ' and 90 deg 01 min fails. This check parses LatDeg's own text, so an invalid
                    ' degree box also makes it throw.
                    If CInt(txtBox.Text) > 0 And (CInt(LatDeg.Text) >= 90 Or CInt(LatDeg.Text) <= -90) Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    ElseIf CInt(txtBox.Text) > 59 Or CInt(txtBox.Text) < 0 Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    End If
                ElseIf txtBox.Name = LatSec.Name Then
                    If CInt(txtBox.Text) > 0 And (CInt(LatDeg.Text) >= 90 Or CInt(LatDeg.Text) <= -90) Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    ElseIf CInt(txtBox.Text) > 59 Or CInt(txtBox.Text) < 0 Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    End If
                ElseIf txtBox.Name = LonDeg.Name Then
                    ' Both limits are inclusive: 180 and -180 pass, while 181 fails.
                    If CInt(txtBox.Text) > 180 Or CInt(txtBox.Text) < -180 Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    End If
                ElseIf txtBox.Name = LonMin.Name Then
                    ' As with latitude, minutes must be 0 at plus or minus 180 degrees, and the
                    ' LonDeg box text is parsed here.
                    If CInt(txtBox.Text) > 0 And (CInt(LonDeg.Text) >= 180 Or CInt(LonDeg.Text) <= -180) Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    ElseIf CInt(txtBox.Text) > 59 Or CInt(txtBox.Text) < 0 Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    End If
                ElseIf txtBox.Name = LonSec.Name Then
                    If CInt(txtBox.Text) > 0 And (CInt(LonDeg.Text) >= 180 Or CInt(LonDeg.Text) <= -180) Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    ElseIf CInt(txtBox.Text) > 59 Or CInt(txtBox.Text) < 0 Then
                        ErrorProvider1.SetError(txtBox, "Not a valid value. Output value out of range")
                        valdationerror = False
                    End If
                End If

            ElseIf txtBox.Name = txtFreq.Name Then
                If txtBox.Text = "" Then
                    ' An empty frequency is written back into the box as 0 and then passes, so
                    ' validation changes the form as a side effect.
                    txtBox.Text = "0"
                ElseIf Not IsNumeric(txtBox.Text) Then
                    ' The example in the message uses the current culture's decimal separator, for
                    ' example 321,45 where the comma is the separator.
                    ErrorProvider1.SetError(txtBox, "Value must be numeric, eg. 321" & System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator & "45")
                    valdationerror = False
                ElseIf CSng(txtBox.Text) < 0 Or CSng(txtBox.Text) > 999 Then
                    ErrorProvider1.SetError(txtBox, "Input error. Value out of range. Numbers between 0 and 999 are accepted")
                    valdationerror = False
                End If
            ElseIf txtBox.Name = txtIdent.Name Then
                If txtBox.Text = "" Then
                    ErrorProvider1.SetError(txtBox, "Missing input. Field must have a value")
                    valdationerror = False
                ElseIf txtBox.Text.IndexOf("'") >= 0 Then
                    'tjekker om variablen indeholder illegal character: '
                    ErrorProvider1.SetError(txtBox, "Input error. Value contains illegal character")
                    valdationerror = False
                End If
            ElseIf txtBox.Name = txtIcao.Name Then
                If txtBox.Text = "" Then
                    ErrorProvider1.SetError(txtBox, "Missing input. Field must have a value")
                    valdationerror = False
                ElseIf txtBox.Text.IndexOf("'") >= 0 Then
                    'tjekker om variablen indeholder illegal character: '
                    ErrorProvider1.SetError(txtBox, "Input error. Value contains illegal character")
                    valdationerror = False
                ElseIf txtBox.Text.Length <> 2 Then
                    ErrorProvider1.SetError(txtBox, "Input error. Value must be a two-letter icao-code indicating the area, eg. EK")
                    valdationerror = False
                End If
            ElseIf txtBox.Name = txtName.Name Then
                ' The name may be empty. Only the apostrophe is rejected.
                If txtBox.Text.IndexOf("'") >= 0 Then
                    'tjekker om variablen indeholder illegal character: '
                    ErrorProvider1.SetError(txtBox, "Input error. Value contains illegal character")
                    valdationerror = False
                End If
            ElseIf txtBox.Name = VarDeg.Name Then
                ' VarDeg is only defaulted to 0 and is never checked for being numeric or in
                ' range.
                If txtBox.Text = "" Then
                    txtBox.Text = "0"
                End If
            End If

            Return valdationerror
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Function
    ''' <summary>
    ''' Clears earlier error marks, then checks text boxes in the order of the Controls collection.
    ''' It stops at the first failure, so at most one box is marked per click.
    ''' </summary>
    Private Function Validatefields() As Boolean
        Dim FormValuesAreOK As Boolean = True
        Dim Ctrl As Windows.Forms.TextBox
        Try
            ErrorProvider1.Clear()
            ' Me.Controls holds only the form's direct children, so a text box placed inside a
            ' panel or group box is not visited here.
            For Each uicontrol As Windows.Forms.Control In Me.Controls
                If TypeOf uicontrol Is Windows.Forms.TextBox Then
                    Ctrl = uicontrol
                    If Not Pos_Validating(Ctrl) Then
                        FormValuesAreOK = False
                        Exit For
                    End If
                End If
            Next

            Return FormValuesAreOK
        Catch ex As Exception
            ' After the handler runs, the function returns False because the Catch gives no other
            ' value.
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Function

    End Class
