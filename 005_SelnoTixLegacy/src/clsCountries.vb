' Holds a fixed-size array of two-letter country codes, with a type converter so
' TypeDescriptor-based UI can show it as an expandable object whose collapsed text is the
' comma-joined list. The constructor fills 24 empty slots, ToString builds that display text, and
' ToPPSStamSetting renders the same entries as quoted, uppercased lines.
Imports System.ComponentModel

<TypeConverter(GetType(CountriesConverter))> Public Class clsCountries

#Region "Constructors"
    Public Sub New()
        ' ReDim 23 gives indices 0 to 23, which is 24 slots; each is set to an empty string so a
        ' new instance never hands Nothing to the formatting methods.
        ReDim m_Countries(23)
        For Counter As Integer = 0 To m_Countries.Length - 1
            m_Countries(Counter) = ""
        Next
    End Sub

#End Region

#Region "Properties"
    Private m_Countries() As String
    <Description("List of Countries (2 letter ICAO)")>
    Property Countries() As String()
        Get
            Return m_Countries
        End Get
        Set(value As String())
            ' The caller's array is stored as is, with no length check; a Nothing array makes both
            ' formatting loops throw.
            m_Countries = value
        End Set
    End Property
#End Region

#Region "Overrides"

    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        For Each Tmp As String In Countries
            If IsNothing(Tmp) Then Tmp = ""
            ' The separator depends on whether the builder is still empty, so leading empty
            ' entries add nothing: {"", "NO", "SE"} gives NO,SE, and 24 empty slots give an empty
            ' string.
            If sb.Length = 0 Then
                sb.Append(Tmp)
            Else
                sb.AppendFormat(",{0}", Tmp)
            End If
        Next
        Return sb.ToString
    End Function

#End Region

#Region "Functions"

    Public Function ToPPSStamSetting() As String
        Dim sb As New Text.StringBuilder
        Dim q As String = """"
        Dim Seperator As String = vbCrLf
        For Each Tmp As String In Countries
            If IsNothing(Tmp) Then Tmp = ""
            If sb.Length = 0 Then
                ' The quotes make even an empty entry produce text, so every entry yields a line:
                ' {"no", ""} gives "NO", then CRLF, then "".
                sb.AppendFormat("{0}{1}{2}", q, Tmp.ToUpper, q)
            Else
                sb.AppendFormat("{0}{1}{2}{3}", Seperator, q, Tmp.ToUpper, q)
            End If
        Next
        Return sb.ToString
    End Function
#End Region

End Class

Friend Class CountriesConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' Only string conversion of a clsCountries is handled here; anything else falls to the
        ' base expandable-object behaviour.
        If destinationType Is GetType(String) AndAlso TypeOf value Is clsCountries Then
            Return CType(value, clsCountries).ToString
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
