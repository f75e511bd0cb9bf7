' Supplies the one-line text that property editors show for a clsBottomText, while the
' ExpandableObjectConverter base keeps its members expandable. ConvertTo reads Line1 to Line4 in
' order and joins the non-empty ones with CRLF. Any other conversion goes to the base class.
Imports System.ComponentModel

''' <summary>
''' Shows a clsBottomText in property editors as one string, with up to four lines joined by CRLF.
''' </summary>
Friend Class BottomTextConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso TypeOf value Is clsBottomText Then
            With CType(value, clsBottomText)
                Dim Temp As String
                ' A null Line1 becomes an empty string, so the checks below can treat "" as
                ' meaning no text has been collected yet.
                If IsNothing(.Line1) Then
                    Temp = ""
                Else
                    Temp = .Line1
                End If
                ' Null or empty later lines are skipped, and a CRLF is added only when text
                ' already exists. For example, Line1 "", Line3 "A" and Line4 "B" give "A" & CRLF &
                ' "B" with no leading break.
                If Not (IsNothing(.Line2)) AndAlso .Line2 <> "" Then Temp = If(Temp = "", .Line2, Temp & vbCrLf & .Line2)
                If Not (IsNothing(.Line3)) AndAlso .Line3 <> "" Then Temp = If(Temp = "", .Line3, Temp & vbCrLf & .Line3)
                If Not (IsNothing(.Line4)) AndAlso .Line4 <> "" Then Temp = If(Temp = "", .Line4, Temp & vbCrLf & .Line4)
                Return Temp
            End With
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
