' Shows a list of recorded actions and lets the user view one entry in full, print the list, copy
' the selected lines, or clear the actions. Printing works through shared fields: PrintList loads
' every line into sb and starts Pd. Pd's page handler then draws either all of sb or, through
' SetNextTextSize, only the part that fits, and trims that part from sb so each page continues
' where the last one stopped. Clearing asks the main form to clear its actions and then unbinds
' the list.
Imports ErrorHandler
Imports System.Text

Public Class frmShowActions

	Private Sub lstActions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
	  Handles lstActions.DoubleClick

		Dim frm As New frmShowText
		Try
			' The double-clicked entry's value is shown in a modal text dialog, and the Finally
			' block disposes of the dialog whether or not showing it succeeded.
			frm.TextBox1.Text() = lstActions.SelectedValue.ToString
			frm.ShowDialog(Me)
		Catch ex As Exception
			CatchError(ex)
		Finally
			frm.Dispose()
		End Try
	End Sub

#Region " Menu Item Handlers "

	Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
		Close()
	End Sub

	Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
		PrintList(False)
	End Sub

	Private Sub PrintList(ByVal DefaultPrinter As Boolean)
		Dim printer As New PrintDialog()
		Dim selectedSettings As System.Drawing.Printing.PrinterSettings = New System.Drawing.Printing.PrinterSettings
		Try
			' sb may still hold the last page's text from an earlier job, so it is emptied before
			' being refilled.
			sb.Clear()

			'copy list elements to print
			For Each item As String In lstActions.Items
				sb.AppendFormat("{0}{1}", item, Chr(13) + Chr(10))
			Next

			If Not DefaultPrinter Then
				' Display the Print dialog.
				printer.PrinterSettings = selectedSettings
				If printer.ShowDialog() <> DialogResult.OK Then
					Exit Sub
				End If
				' Set the PrinterSettings property...
				selectedSettings = printer.PrinterSettings

			End If

			' Assigning a new PrintDocument to the WithEvents field is what routes its pages to
			' Pd_PrintPage.
			Pd = New System.Drawing.Printing.PrintDocument
			Pd.PrinterSettings = selectedSettings
			Pd.Print()
		Catch ex As Exception
			CatchError(ex)
			Exit Sub
		End Try
	End Sub

	Private Sub Pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Pd.PrintPage

		Try

			'test all
			If e.Graphics.MeasureString(sb.ToString, clsMain.PrintFont).Height < e.MarginBounds.Height Then
				Printing = sb
				'all text fits on the page.
				'print all text and end printing
				e.Graphics.DrawString(Printing.ToString, clsMain.PrintFont, clsMain.PrintBrush, 10, 10)
				'indicate no more pages 
				e.HasMorePages = False

			Else
				'test what fits and then print and set members to more pages

				SetNextTextSize(e)
				e.Graphics.DrawString(Printing.ToString, clsMain.PrintFont, clsMain.PrintBrush, 10, 10)
				'indicate MORE CHILD  pages 
				e.HasMorePages = True

			End If

		Catch ex As Exception
			ErrorHandler.ErrorHandler.CatchError(ex)
		End Try

	End Sub

	Private Sub SetNextTextSize(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
		Try

			Printing = New StringBuilder
			Dim textSize As SizeF
			Dim i As Integer


			For i = 0 To sb.Length - 1
				Printing.Append(sb.Chars(i))
				textSize = e.Graphics.MeasureString(Printing.ToString, clsMain.PrintFont)

				' Text grows one character at a time until it reaches the margin height, and the
				' character that overflows is left in sb. For example, if sb holds "ABCDE" and
				' "ABCD" overflows (i = 3), this page gets "ABC" and sb keeps "DE".
				If textSize.Height >= e.MarginBounds.Height Then
					Printing.Remove(Printing.Length - 1, 1)
					Exit For
				End If
			Next
			sb.Remove(0, i)


		Catch ex As Exception
			ErrorHandler.ErrorHandler.CatchError(ex)
		End Try
	End Sub



#End Region

	Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
		Try
			ClearActions()
		Catch ex As Exception
			CatchError(ex)
		End Try
	End Sub

	Private Sub ClearActions()
		Try
			' DirectCast throws if MainForm is not a frmMain; the error is reported and the list
			' stays bound.
			DirectCast(clsMain.MainForm, frmMain).ClearActions()
			lstActions.DataSource = Nothing
		Catch ex As Exception
			CatchError(ex)
		End Try
	End Sub

	Private Sub MenuEditCopy_Click(sender As Object, e As EventArgs) Handles MenuEditCopy.Click
		Try
			CopySelectionToClipboard()
		Catch ex As Exception
			CatchError(ex)
		End Try
	End Sub

	Private Sub CopySelectionToClipboard()
		Dim CopyText As String
		Dim stb As New StringBuilder
		Try
			'copy list to Global.Clipboard.
			'copy list elements to print
			For Each CopyText In lstActions.SelectedItems
				stb.AppendFormat("{0}{1}", CopyText, Chr(13) + Chr(10))
			Next
			Clipboard.SetDataObject(stb.ToString)
		Catch ex As Exception
			CatchError(ex)
		End Try
	End Sub

	Dim sb As New StringBuilder
	Dim Printing As New StringBuilder
	Dim WithEvents Pd As System.Drawing.Printing.PrintDocument


End Class
