' Writes a small tab-separated info file about the machine and account into the group zip's
' temporary folder. The file's name and folder both come from the EGroupZip given to the
' constructor, so that zip's TempDir must be set before the path is read or the file is created.
Imports System.IO

Friend Class EGroupMetaData

  Private m_groupZip As EGroupZip

  ''' <summary>
  ''' This constructor leaves the zip reference empty, so the path properties and CreateMetadataFile
  ''' need the other constructor.
  ''' </summary>
  Sub New()


  End Sub

  Sub New(ByVal groupZip As EGroupZip)
    m_groupZip = groupZip
  End Sub

  Friend Property PPSName As String
  Friend Property PPSVersion As String
  Friend Property AccountName As String

  Friend ReadOnly Property MetadataFilePath As String
    Get
      Return Path.Combine(m_groupZip.TempDir.Name, MetadataFileName)
    End Get
  End Property

  Friend ReadOnly Property MetadataFileName() As String
    Get
      ' The account ID prefixes a fixed suffix, so account "A1" gives "A1group.info".
      Return m_groupZip.AccountID + "group.info"
    End Get
  End Property

  Friend Sub CreateMetadataFile()
    Try
      Using sw As StreamWriter = File.CreateText(MetadataFilePath)
        sw.Write("Created (UTC):" & vbTab & Now.ToUniversalTime & vbNewLine)
        sw.Write("PPS Account:" & vbTab & m_groupZip.AccountID & vbNewLine)
        sw.Write("PC Name:" & vbTab & My.Computer.Name & vbNewLine)
        sw.Write("OS Version:" & vbTab & My.Computer.Info.OSVersion & "/" & My.Computer.Info.OSFullName & vbNewLine)
        sw.Write("PC User Name:" & vbTab & System.Environment.UserName & vbNewLine)
        sw.Write("PC Domain Name:" & vbTab & System.Environment.UserDomainName & vbNewLine)
        sw.Write("IP Address:" & vbTab & GetIPAddress() & vbNewLine)
        sw.Close()
      End Using
    Catch ex As Exception

    End Try
  End Sub

  Private Function GetIPAddress() As String
    Dim ipAddress As System.Net.IPAddress
    Dim ipAddresses As System.Net.IPAddress()
    Dim ipString As String = String.Empty

    ipAddresses = System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName())

    For Each ipAddress In ipAddresses
      ' Every address is followed by a slash, so two addresses give "first/second/".
      ipString = ipString & ipAddress.ToString & "/"
    Next

    Return ipString
  End Function

End Class
