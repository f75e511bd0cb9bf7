' Keeps one process-wide connected flag that callers set and read; nothing here tests the network.
Namespace Connectivity


Public Class Network

    Private Shared _IsConnected As Boolean
    Public Shared Property IsConnected() As Boolean
        Get
            Return _IsConnected
        End Get
        Set(ByVal value As Boolean)
            _IsConnected = value
        End Set
    End Property

End Class



End Namespace
