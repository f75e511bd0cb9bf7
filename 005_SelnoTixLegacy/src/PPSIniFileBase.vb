Imports ASInterfaces.UserInterfaces
Imports System.Text
Imports System.IO

''' <summary>
''' Base class for all PPS .ini file.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class PPSIniFileBase
    ''' <summary>
    ''' Maps each key to one output line. Re-adding a key replaces its value and keeps its
    ''' existing entry. With WithoutKey the reader sees values only, so the Dictionary's
    ''' enumeration order is all that identifies them.
    ''' </summary>
    Private FileContent As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' This default survives only for the PPSAcftStandAlone command, because the constructor
    ''' renames the file for every other command.
    ''' </summary>
    Protected FileName As String = "PPSWin.ini"
    Protected CurrentUser As IUser

    ''' <summary>
    ''' Minimally, we need to know what user we are saving for, and what PPS Command to initialize with.
    ''' </summary>
    ''' <param name="user">The User who will be using that .ini file.</param>
    ''' <param name="PPSCommand">Specifies which command is being executed, and how to initialize this .ini file based on that command (not all param sets are required for all commands).</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal user As IUser, ByVal PPSCommand As PPSCommands)
        CurrentUser = user
        ' The standalone file gets no standard entries, no command line and no new FileName,
        ' so its subclass must set FileName itself.
        If PPSCommand.Equals(PPSCommands.PPSAcftStandAlone) = False Then
            'These values are standard to all PPS ini files, except PPSAcftStandAlone.ini files.
            AddFileContent(FileContentType.PPSShareDirBase)
            AddFileContent(FileContentType.CommonAppDataDir)
            AddFileContent(FileContentType.UserTempDir)
            AddFileContent(FileContentType.InputDataDir)
            AddFileContent(FileContentType.PPSNameIcaoId)
            AddFileContent(FileContentType.NavDataDir)

            ' The enum name is the value, and the same name names the file below. For example,
            ' PPSFLT gives PPSFLT.ini.
            AddFileContent(FileContentType.PPSCommand, PPSCommand.ToString)

            FileName = String.Format("{0}.ini", PPSCommand.ToString)

        End If
    End Sub

    ''' <summary>
    ''' Float FileContentTypes to the top of the FileContent Dictionary, and possibly set the value.
    ''' </summary>
    ''' <param name="type">any value from Enumeration FileContentType.</param>
    ''' <param name="value">in the case of AcftName and PPSCommand, you must pass in a value, for all other FileContentTypes, leave empty.</param>
    ''' <remarks>Leave second param empty for all values that are included in either PPSCommand or AcftName params within the Constructor.</remarks>
    Protected Sub AddFileContent(ByVal type As FileContentType, Optional ByVal value As String = Nothing)

        Dim tmpVal As String
        tmpVal = value

        ' An empty string counts as no value, so every type except PPSCommand falls back to a
        ' computed default. A type with no Case here adds nothing.
        Select Case type
            Case FileContentType.AcftName
                'We just need to put the name of the ACFT file into the content
                If String.IsNullOrEmpty(tmpVal) Then
                    ' A placeholder, so the line is still written when no aircraft name is
                    ' given.
                    tmpVal = "???"
                End If
                AddToFileContent(FileContentType.AcftName.ToString, tmpVal)
            Case FileContentType.AcftDirectoryPath
                If String.IsNullOrEmpty(tmpVal) Then
                    ' Requires CurrentUser and its CurrentAccount to be non-Nothing. The
                    ' trailing backslash is part of the value.
                    tmpVal = String.Format("{0}\", PPS2CBSettings.AssetsDir(CurrentUser.CurrentAccount))
                End If
                AddToFileContent(FileContentType.AcftDirectoryPath.ToString, tmpVal)
            Case FileContentType.TempDirectoryPath
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = String.Format("{0}\", PPSFileSystem.GetHomepath())
                End If
                AddToFileContent(FileContentType.TempDirectoryPath.ToString, tmpVal)
            Case FileContentType.PdfProgram
                If String.IsNullOrEmpty(tmpVal) Then
                    ' No separator is inserted before Flightplanning, so this is well formed
                    ' only when GetPPSProgramFiles ends with a backslash.
                    tmpVal = String.Format("{0}Flightplanning\{1}", MFileLocationsManager.Instance.GetPPSProgramFiles(), PPS2CBSettings.GetPdfUtilitiesrFileName)
                End If
                AddToFileContent(FileContentType.PdfProgram.ToString, tmpVal)

            Case FileContentType.PPSShareDirBase
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = PPS2CBSettings.PPSShareDirBase
                End If
                ' The key is resource text, not the enum name. Changing that resource changes
                ' the key the legacy tool reads; the same applies to the other resource-keyed
                ' entries.
                AddToFileContent(My.Resources.Strings.PPSStartupCmd_CompanyDataDir, tmpVal)
            Case FileContentType.CommonAppDataDir
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = PPS2CBSettings.ProgramDataDir
                End If
                AddToFileContent(My.Resources.Strings.PPSStartupCmd_CommonAppDataDir, tmpVal)
            Case FileContentType.UserTempDir
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = PPSFileSystem.GetHomepath
                End If
                AddToFileContent(My.Resources.Strings.PPSStartupCmd_UserTempDir, tmpVal)
            Case FileContentType.InputDataDir
                'The Msg Sender uses 'Input Data' as the Input Data dir.
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = GetInputDataDir()
                End If
                AddToFileContent(My.Resources.Strings.InputDataDirPrefix, tmpVal)
            Case FileContentType.PPSNameIcaoId
                ' With no user the value stays Nothing and is written as an empty value. With
                ' a user, its CurrentAccount must be non-Nothing.
                If String.IsNullOrEmpty(tmpVal) AndAlso CurrentUser IsNot Nothing Then
                    tmpVal = GetPPSNameICAOId(CurrentUser)
                End If
                AddToFileContent(FileContentType.PPSNameIcaoId.ToString, tmpVal)
            Case FileContentType.PPSCommand
                'The PPSCommand being executed must be passed in,
                'since we need to know what Input dir to use
                If String.IsNullOrEmpty(tmpVal) Then
                    ' The command cannot be defaulted; an empty value throws before anything
                    ' is added.
                    Throw New Exception("When calling this method with the PPSCommand type, a value must be specified")
                End If
                AddToFileContent(My.Resources.Strings.PPSCommandPrefix, tmpVal)
            Case FileContentType.PPSSharedMutex
                'Create a unique ID for the PPSSharedMutex before adding it to the INI file
                If String.IsNullOrEmpty(tmpVal) Then
                    ' A new name on every call: a 36-character Guid plus "_PPSAliveMutex", 50
                    ' characters in all.
                    tmpVal = GetPPSSharedMutexName()
                End If
                AddToFileContent(My.Resources.Strings.PPSSharedMutexNamePrefix, tmpVal)
            Case FileContentType.WxDataDir
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = PPS2CBSettings.WXDir
                End If
                AddToFileContent(FileContentType.WxDataDir.ToString, tmpVal)
            Case FileContentType.MetDataDir
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = PPS2CBSettings.MetDir
                End If
                AddToFileContent(FileContentType.MetDataDir.ToString, tmpVal)
            Case FileContentType.NavDataDir
                If String.IsNullOrEmpty(tmpVal) Then
                    ' May be Nothing or the bare NAV folder when the data-set lookup fails.
                    tmpVal = GetCurrentNAVDataDir()
                End If
                AddToFileContent(FileContentType.NavDataDir.ToString, tmpVal)
            Case FileContentType.FastRoutingExeFilePath
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = PPS2CBSettings.FastRoutingExeFilePath()
                End If
                AddToFileContent(FileContentType.FastRoutingExeFilePath.ToString, tmpVal)
            Case FileContentType.UniqueId
                If String.IsNullOrEmpty(tmpVal) Then
                    ' The default 36-character hyphenated Guid form, new for each instance.
                    tmpVal = Guid.NewGuid.ToString()
                End If
                AddToFileContent(FileContentType.UniqueId.ToString, tmpVal)
            Case FileContentType.FullAccountName
                If String.IsNullOrEmpty(tmpVal) AndAlso CurrentUser IsNot Nothing Then
                    ' Whatever IUser.ToString returns; Nothing when there is no user.
                    tmpVal = CurrentUser.ToString
                End If
                AddToFileContent(FileContentType.FullAccountName.ToString, tmpVal)
            Case FileContentType.DepartureTime
                If String.IsNullOrEmpty(tmpVal) Then
                    ' The current UTC time to the minute as 12 digits, 24-hour, with no
                    ' separators. The local time zone plays no part.
                    tmpVal = System.DateTime.UtcNow.ToString("yyyyMMddHHmm")
                End If
                AddToFileContent(FileContentType.DepartureTime.ToString, tmpVal)
            Case FileContentType.PPSProgramFiles
                If String.IsNullOrEmpty(tmpVal) Then
                    tmpVal = MFileLocationsManager.Instance.GetPPSProgramFiles()
                End If
                AddToFileContent(FileContentType.PPSProgramFiles.ToString, tmpVal)

        End Select

    End Sub

    ''' <summary>
    ''' Add Key,Value Pair into underlying Dictionary.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Sub AddToFileContent(ByVal key As String, ByVal value As String)
        If FileContent.ContainsKey(key) Then
            FileContent.Item(key) = value
        Else
            FileContent.Add(key, value)
        End If
    End Sub

    ''' <summary>
    ''' Expects to find a certain dir under a certain path, based on where the Win Dos PPS programs are kept.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCurrentNAVDataDir() As String
        Dim CurrentNavPath As String = Nothing
        Try
            ' Returns Nothing if this line throws, and the bare ...\NAV path if the lookup
            ' below throws or finds no legacy folder. Otherwise it returns ...\NAV\ followed
            ' by LegacyPath.
            CurrentNavPath = String.Format("{0}\NAV", PPS2CBSettings.ProgramDataGISDir)

            'get the data set that is the most recent AND can be used now
            Dim LegacyNav2Data = EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(DateTime.UtcNow, False)

            'if we have a valid Legacy folder then append it to the nav path
            If LegacyNav2Data IsNot Nothing AndAlso Not String.IsNullOrEmpty(LegacyNav2Data.LegacyPath) Then
                CurrentNavPath = String.Format("{0}\{1}", CurrentNavPath, LegacyNav2Data.LegacyPath)
            End If
        Catch exc As Exception
            'Assume that any error here is due to a missing Assets dir, therefore no nav path and no error should be given.
            'User will be told elsewhere that they are missing Nav Data.
        End Try
        Return CurrentNavPath
    End Function

    Protected Overridable Function GetInputDataDir() As String
        'The Msg Sender uses 'Input Data' as the Input Data dir.
        Dim IDDirectory As String = String.Format("{0}\{1}", GetPPSCommunicationDir(), "Input Data")

        ' Because the folder is created here, both the constructor (through InputDataDir) and
        ' Save without a path ensure Input Data exists.
        Dim MDDirectory As New DirectoryInfo(IDDirectory)
        If Not (MDDirectory.Exists) Then
            MDDirectory.Create()
        End If

        Return MDDirectory.FullName
    End Function

    Protected Function GetPPSCommunicationDir() As String
        'Return the PPS Communication dir to the caller.

        Return String.Format("{0}\{1}", PPSFileSystem.GetHomepath, "PPS Communication")
    End Function

    ''' <summary>
    ''' Calls Guid.NewGuid() to get a globally unique ID, then returns a string version of that unique ID.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetPPSSharedMutexName() As String
        ' in case we decide to incorporate a non-guid into the 
        '   PPSSharedMutexName in our flight ini
        ' SEE PPS2MsgSender.GetPPSSharedMutexName

        Return Guid.NewGuid().ToString & "_PPSAliveMutex"
    End Function

    ''' <summary>
    ''' Requires user.CurrentAccount to be non-Nothing.
    ''' </summary>
    Protected Function GetPPSNameICAOId(ByVal user As IUser) As String
        'Return the ICAO_ID of the user's current account.
        Return user.CurrentAccount.ICAO_ID
    End Function

    Public Function Save(ByVal WithoutKey As Boolean, Optional ByVal SaveAsUnicode As Boolean = False) As String
        ' Writes into Input Data under the user's home path, creating that folder if needed.
        Dim FilePath As String = Path.Combine(GetInputDataDir, FileName)
        Return Save(FilePath, WithoutKey, SaveAsUnicode)
    End Function

    ''' <summary>
    ''' Overwrites any existing file. Returns the path actually written, which differs from
    ''' FilePath when SaveAsUnicode is set.
    ''' </summary>
    Public Function Save(ByVal FilePath As String, ByVal WithoutKey As Boolean, Optional ByVal SaveAsUnicode As Boolean = False)
        Dim str As String = GetFileContentAsString(WithoutKey)

        If SaveAsUnicode Then
            ' For example, ...\PPSFLT.ini becomes ...\PPSFLT_unicode.ini, so both encodings
            ' can sit side by side.
            FilePath = Path.Combine(Path.GetDirectoryName(FilePath), Path.GetFileNameWithoutExtension(FilePath) & "_unicode" & Path.GetExtension(FilePath))
            ' UTF-16 little-endian, written with a byte order mark.
            File.WriteAllText(FilePath, str, Encoding.Unicode)
        Else
            ' Characters outside Windows-1252 are replaced on write, so text outside that code
            ' page needs the Unicode option.
            File.WriteAllText(FilePath, str, Encoding.GetEncoding(1252))
        End If

        Return FilePath
    End Function

    Private Function GetFileContentAsString(ByVal WithoutKey As Boolean) As String
        Dim FileAsString As New StringBuilder()

        'This method is essentially the heart of this class, once the Dictionary has been initialized,
        'we simply read through our Dictionary and grab each Key,Value pair and add them to the StringBuilder.

        'Writing to Unicode Files:
        'http://support.microsoft.com/kb/816148

        For Each key As String In FileContent.Keys
            'Add each opt in the form KeyName;Option as String
            If WithoutKey Then
                ' Values only, one per line, so the reader depends on line order alone.
                FileAsString.AppendLine(String.Format("{0}", FileContent.Item(key)))
            Else
                ' Key and value are joined by a semicolon; a Nothing value leaves just the key
                ' and the semicolon.
                FileAsString.AppendLine(String.Format("{0};{1}", key, FileContent.Item(key)))
            End If
        Next

        Return FileAsString.ToString()
    End Function

End Class
