' Holds a distance threshold and a percentage, and shows the pair in property editors as
' comma-separated text. The TypeConverter attribute ties clsRoutePercentage to
' RoutePercentageConverter, whose ConvertTo builds the string from the two fields. Other target
' types fall through to ExpandableObjectConverter, which also lets the grid expand Distance and
' Percentage for direct editing.
Imports System.ComponentModel

''' <summary>
''' The converter shows this object as "Distance,Percentage" text while keeping both fields
''' editable.
''' </summary>
<TypeConverter(GetType(RoutePercentageConverter))> Public Class clsRoutePercentage
    ''' <summary>
    ''' Both fields start at 0, so a new instance displays as "0,0" until a negative value is set.
    ''' </summary>
    Private _Distance As Integer
    Private _Percentage As Integer

    <Description("If the route distance is less than this value, then the percentage will be added to the route distance. If the value is less than 0, no value will be saved.")>
    Property Distance() As Integer
        Get
            Return _Distance
        End Get
        Set(ByVal Value As Integer)
            _Distance = Value
        End Set
    End Property

    <Description("The percentage to be added to the route distance. If the value is less than 0, no value will be saved.")>
    Property Percentage() As Integer
        Get
            Return _Percentage
        End Get
        Set(ByVal Value As Integer)
            _Percentage = Value
        End Set
    End Property

End Class

Friend Class RoutePercentageConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso TypeOf value Is clsRoutePercentage Then
            Dim Route As clsRoutePercentage = CType(value, clsRoutePercentage)
            Dim Temp As String = ""
            If Route Is Nothing Then
                Return ""
            ElseIf Route.Distance < 0 AndAlso Route.Percentage < 0 Then
                Return ""
            Else
                ' Negative values are left out of the text. Distance 500 with Percentage 10 gives
                ' "500,10", Distance -1 with 10 gives ",10", and 500 with -1 gives "500".
                If Route.Distance >= 0 Then Temp = Route.Distance.ToString
                If Route.Percentage >= 0 Then Temp = Temp & "," & Route.Percentage.ToString
                Return Temp
            End If
        End If
        ' Targets other than String, or values that are not a clsRoutePercentage, get the base
        ' converter's behavior.
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
