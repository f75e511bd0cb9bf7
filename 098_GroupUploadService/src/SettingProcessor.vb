' Loads the group-upload settings from an XML file in the shared group folder, and creates that
' file with defaults when it is absent. The defaults come from the account folders that the
' controller's GroupLocation finds under the root. XmlSerializer writes and reads the
' GroupSettings shape.
Imports System.Xml.Serialization
Imports System.IO
Imports SelnoTix.Utility.ASIoUtility

<Serializable()> Public Class GroupSettings
    ''' <summary>
    ''' XmlSerializer handles only public members, so this Friend property is neither written to the
    ''' file nor read back, and it is Nothing after loading.
    ''' </summary>
    Friend Property RootFolder As String
    Public Property GroupInclude As List(Of IncludeAccount)
End Class

<Serializable()> Public Class IncludeAccount
    Public Property AccountID As String
    Public Property IncludeAllInRootFolder As Boolean
    Public Property IncludeSubfolders As String()

End Class

Public Class SettingProcessor

    Private m_controller As CGroupUploadController

    Private Shared DefaultSubfolders() As String = {"Assets",
                                                    "Configuration",
                                                    "GIS"}

    Sub New(ByVal controller As CGroupUploadController)
        m_controller = controller
    End Sub

    Public Sub WriteSettings(ByVal settingFilePath As String)
        Using myStreamWriter As New StreamWriter(settingFilePath)
            Dim myObjectToSerialize As Object = CreateDefaultSettings()
            Dim mySerializer As New XmlSerializer(GetType(GroupSettings))
            mySerializer.Serialize(myStreamWriter, myObjectToSerialize)
        End Using
    End Sub

    ''' <summary>
    ''' Builds one entry per three-character account folder, each including the whole root and
    ''' referencing the same shared DefaultSubfolders array. With no accounts, GroupInclude stays
    ''' Nothing.
    ''' </summary>
    Private Function CreateDefaultSettings() As GroupSettings
        Dim settings As New GroupSettings
        settings.RootFolder =
            CType(m_controller.GroupLocation.RootFolder, ASPath).Path
        Dim accIDs As List(Of String) = m_controller.GroupLocation.GetAllAccountIDs
        If accIDs.Count > 0 Then
            settings.GroupInclude = New List(Of IncludeAccount)
            For iID As Integer = 0 To accIDs.Count - 1
                Dim account As New IncludeAccount
                account.AccountID = accIDs.Item(iID)
                account.IncludeAllInRootFolder = True
                account.IncludeSubfolders = DefaultSubfolders
                settings.GroupInclude.Add(account)
            Next
        End If

        Return settings
    End Function

    ''' <summary>
    ''' When the file is missing, defaults are written first and then read back, so both branches
    ''' return what the file holds. The StreamWriter in WriteSettings overwrites any existing file
    ''' at that path.
    ''' </summary>
    Friend Function GetSettings() As GroupSettings
        Dim settingFilePath As String = m_controller.GroupLocation.SettingsFilePath

        Dim myXmlSerializer As New XmlSerializer(GetType(GroupSettings))

        If File.Exists(settingFilePath) Then
            Using myStreamReader As New StreamReader(settingFilePath)
                Return CType(myXmlSerializer.Deserialize(myStreamReader), GroupSettings)
            End Using
        Else
            WriteSettings(settingFilePath)
            Using myStreamReader As New StreamReader(settingFilePath)
                Return CType(myXmlSerializer.Deserialize(myStreamReader), GroupSettings)
            End Using
        End If
    End Function

End Class
