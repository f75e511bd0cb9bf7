''' <summary>
''' Holds proxy settings as strings and turns them into Boolean flags by comparing each upper-cased
''' string with the name of an enum member. For example, UseProxy "auto" matches AUTO, so AutoProxy
''' is True. Clone gives a memberwise copy that can be edited on its own.
''' </summary>
Public Class ProxySettings
    Implements ICloneable
#Region "Properties"
    Public Property UseProxy As String
    Public Property AuthProxy As String
    Public Property ProxyAddress As String
    Public Property ProxyPort As String
    Public Property ProxyUsername As String
    Public Property ProxyPassword As String
    Public Property IpTimeOut As Integer
    Public Property HttpPath As String
    Public Property UseSystemProxy As String

#Region " Options "

    Public ReadOnly Property AutoProxy As Boolean
        Get
            ' Because of the upper-casing, any letter case matches. A value that names none of the
            ' options makes AutoProxy, SpecificProxy and NoProxy all False. If UseProxy is
            ' Nothing, reading the property throws.
            If _UseProxy.ToUpper = ProxyOptions.AUTO.ToString Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property SpecificProxy As Boolean
        Get
            If _UseProxy.ToUpper = ProxyOptions.YES.ToString Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property NoProxy As Boolean
        Get
            If _UseProxy.ToUpper = ProxyOptions.NO.ToString Then Return True Else Return False
        End Get
    End Property

#End Region

#Region " Proxy authentication options "

    Public ReadOnly Property ProxyAuth As Boolean
        Get
            ' Only "YES", in any case, turns this on. "NO" and any other text turn it off.
            If AuthProxy.ToUpper = ProxyAuthOptions.YES.ToString Then Return True Else Return False
        End Get
    End Property

#End Region

#Region " System proxy options "

    Public ReadOnly Property SystemProxy As Boolean
        Get
            If Me.UseSystemProxy.ToUpper = SystemProxyOptions.YES.ToString Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property AutoProxySetting As AutoProxySettings
        Get
            ' Any UseSystemProxy text other than "yes", in any case, gives Default.
            If Me.SystemProxy Then
                Return AutoProxySettings.System
            Else
                Return AutoProxySettings.Default
            End If
        End Get
    End Property


    Public Enum AutoProxySettings
        [Default]
        System
    End Enum

#End Region

#End Region

#Region "Subs and functions"
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' All members are strings or an Integer, so changing a property on the copy leaves the
        ' original unchanged.
        Return MemberwiseClone()
    End Function
#End Region

#Region "Enumerations"

    Public Enum ProxyOptions
        AUTO
        YES
        NO
    End Enum
    Public Enum ProxyAuthOptions
        YES
        [NO]
    End Enum
    Public Enum SystemProxyOptions
        YES
        [NO]
    End Enum

#End Region

End Class
