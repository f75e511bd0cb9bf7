' Starts external executables. A core launcher checks that the file exists, builds a
' ProcessStartInfo with the working directory and arguments, and wraps any failure in an exception
' whose message begins "Unable to start". The optional-argument StartProgram and StartDOSProgram
' sit on top of it and log and show errors instead of throwing. The named launchers below resolve
' paths through MFileLocationsManager and PPS2CBSettings, then rethrow, discard or show their own
' errors. DOS launches are also pinned to the first processor when PPSSettings.PPSVersion32Bit is
' "NO".
Imports System.Diagnostics
Imports System.IO
Imports SelnoTix.Foundation.ConfigurationsFoundation
Imports SelnoTix.Utility.ASErrorHandling

Public Class Programs
    ''' <summary>
    ''' Launches as a non-DOS program and does not throw on launch failure: the error is logged as
    ''' critical, shown in a message box, and Nothing is returned, so callers must check the result.
    ''' </summary>
    Public Shared Function StartProgram(ByVal ExeFilePath As String, ByVal WorkingDir As String, Optional ByVal Arguments As String = "") As Process
        Dim StartedProc As Process = Nothing
        Try
            StartedProc = StartProgram(ExeFilePath, WorkingDir, Arguments, False)
        Catch ex As Exception
            ASLogManager.Instance.GetLogger(GetType(Programs)).CriticalError(ex.Message, ex)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unable to start " & ExeFilePath)
        End Try
        Return StartedProc
    End Function

    Public Shared Sub OpenInDefaultBrowser(ByVal url As String)
        Process.Start(url)
    End Sub

    ''' <summary>
    ''' Core launcher used by every other entry point; it returns the started process or throws.
    ''' Arguments are assigned only when not empty, so "" leaves the ProcessStartInfo default.
    ''' </summary>
    Public Shared Function StartProgram(ByVal ExeFilePath As String, ByVal WorkingDir As String, ByVal Arguments As String, ByVal DOSProgram As Boolean) As Process
        Dim FileExists As Boolean = False

        Try
            If File.Exists(ExeFilePath) Then
                FileExists = True
            End If

            If FileExists Then
                Dim psi As New ProcessStartInfo(ExeFilePath)
                psi.WorkingDirectory = WorkingDir
                If Arguments <> "" Then
                    psi.Arguments = Arguments
                End If

                Dim startedProc As Process = Process.Start(psi)
                ' Affinity changes only when the setting is exactly "NO" and the caller asked for
                ' a DOS launch; mask 1 sets only bit 0, limiting the process to processor 0.
                If PPSSettings.PPSVersion32Bit = "NO" Then
                    If DOSProgram = True Then
                        Dim affinityMask As IntPtr = New IntPtr(1)
                        startedProc.ProcessorAffinity = affinityMask
                    End If
                End If
                Return startedProc
            Else
                ' Thrown inside the Try, so it is caught below and wrapped like any other failure.
                Throw New FileNotFoundException(String.Format("The {0} executable was not found", ExeFilePath), ExeFilePath)
            End If

        Catch ex As Exception
                ' Wraps everything, including the FileNotFoundException above: the message becomes
                ' "Unable to start " plus the inner message, and the original stays as
                ' InnerException.
                Throw New Exception(String.Format("Unable to start {0}", ex.Message), ex)
        End Try

    End Function

    ''' <summary>
    ''' Same existence check and wrapping as the core launcher, but it asks the shell to run the
    ''' file with the "runas" verb, which needs UseShellExecute True and brings up an elevation
    ''' prompt; no affinity handling is done.
    ''' </summary>
    Public Shared Function StartElevatedProgram(ByVal ExeFilePath As String, ByVal WorkingDir As String, ByVal Arguments As String) As Process
        Dim FileExists As Boolean = False

        Try
            If File.Exists(ExeFilePath) Then
                FileExists = True
            End If

            If FileExists Then
                Dim psi As New ProcessStartInfo(ExeFilePath)
                psi.WorkingDirectory = WorkingDir
                psi.UseShellExecute = True
                psi.Verb = "runas"
                psi.WindowStyle = ProcessWindowStyle.Normal
                If Arguments <> "" Then
                    psi.Arguments = Arguments
                End If

                Dim startedProc As Process = Process.Start(psi)
                Return startedProc
            Else
                Throw New FileNotFoundException(String.Format("The {0} executable was not found", ExeFilePath), ExeFilePath)
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("Unable to start {0}", ex.Message), ex)
        End Try

    End Function


    ''' <summary>
    ''' The working directory is the folder that holds the executable. The called overload already
    ''' catches launch errors, so this Catch only sees failures from resolving the path.
    ''' </summary>
    Public Shared Sub StartControlPanelSettingsProgram(ByVal Arguments As String)
        Try
            StartProgram(MFileLocationsManager.Instance.PPSControlPanelSettingsExeFilePath, Path.GetDirectoryName(MFileLocationsManager.Instance.PPSControlPanelSettingsExeFilePath), Arguments)
        Catch ex As Exception
            Throw New Exception("Unable to start PPSControlPanelSettings program", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Failures here and in the two launchers below are caught and discarded; nothing is logged,
    ''' shown or rethrown.
    ''' </summary>
    Public Shared Sub StartGroupUpload()
        Try
            StartProgram(MFileLocationsManager.Instance.GroupUploadExeFilePath, Path.GetDirectoryName(MFileLocationsManager.Instance.GroupUploadExeFilePath), "")
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub StartFlightPlanningSystem()
        Try
            StartProgram(MFileLocationsManager.Instance.GetPPS8ProgramExeFilePath, Path.GetDirectoryName(MFileLocationsManager.Instance.GetPPS8ProgramExeFilePath), "")
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub StartPPSWizard(ByVal wizardConfigName As String)
        Try
            StartProgram(MFileLocationsManager.Instance.GetPPS8WizardExeFilePath, Path.GetDirectoryName(MFileLocationsManager.Instance.GetPPS8WizardExeFilePath), "")
        Catch ex As Exception

        End Try
    End Sub

    Private Shared Function GetPPSDOSExePath(ByVal ExeFileName As String) As String
        Return Path.Combine(MFileLocationsManager.Instance.PPSDOSProgramPath, ExeFileName)
    End Function

    ''' <summary>
    ''' Same as the optional-argument StartProgram but with DOSProgram True, so affinity rules
    ''' apply; errors are logged and shown, never rethrown.
    ''' </summary>
    Public Shared Sub StartDOSProgram(ByVal ExeFilePath As String, ByVal WorkingDir As String, Optional ByVal Arguments As String = "")
        Try
            StartProgram(ExeFilePath, WorkingDir, Arguments, True)
        Catch ex As Exception
            ASLogManager.Instance.GetLogger(GetType(Programs)).CriticalError(ex.Message, ex)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unable to start " & ExeFilePath)
        End Try
    End Sub


    ''' <summary>
    ''' A Nothing user falls back to the current user. The configuration directory of the user's
    ''' current account serves as both working directory and command-line argument. StartDOSProgram
    ''' handles launch errors itself, so this Catch only sees failures from the settings lookups.
    ''' </summary>
    Public Shared Sub StartFlightLogEditor(ByVal user As ASInterfaces.UserInterfaces.IUser)
        Try
            If user Is Nothing Then
                user = PPS2CBSettings.GetCurrentUser()

            End If
            StartDOSProgram(GetPPSDOSExePath(PPS2CBSettings.GetPPSFlightLogEditorFileName), PPS2CBSettings.CompanyConfigurationDir(user.CurrentAccount), PPS2CBSettings.CompanyConfigurationDir(user.CurrentAccount))
        Catch ex As Exception
            Throw New Exception("Unable to start PPS FlightLog Editor", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the flight log editor, user is not defaulted here; it goes straight to the
    ''' command-line builder, with the company data directory as working directory.
    ''' </summary>
    Public Shared Sub StartAircraftEditor(ByVal user As ASInterfaces.UserInterfaces.IUser)
        Try
            Dim acftEditorFileName = PPS2CBSettings.GetPPSAcftEditorFileName
            Dim acftEditorCommandLine = PPS2CBSettings.GetPPSAcftEditorCommandLine(user)
            StartDOSProgram(GetPPSDOSExePath(acftEditorFileName), PPS2CBSettings.CompanyDataDir, acftEditorCommandLine)
        Catch ex As Exception
            Throw New Exception("Unable to start Aircraft Editor", ex)
        End Try
    End Sub

    Public Shared Sub StartAircraftStandAloneEditor(ByVal user As ASInterfaces.UserInterfaces.IUser, ByVal acft As String)
        Try
            Dim acftStandAloneEditorFileName = PPS2CBSettings.GetPPSAcftStandAloneEditorFileName
            Dim acftStandAloneEditorCommandLine = PPS2CBSettings.GetPPSAcftStandAloneEditorCommandLine(user, acft)
            StartDOSProgram(GetPPSDOSExePath(acftStandAloneEditorFileName), PPS2CBSettings.CompanyDataDir, acftStandAloneEditorCommandLine)
        Catch ex As Exception
            Throw New Exception("Unable to start Aircraft Stand Alone Editor", ex)
        End Try
    End Sub

    Public Shared Sub StartPPSData()
        Try
            StartDOSProgram(GetPPSDOSExePath(PPS2CBSettings.GetPPSDataExeFileName), PPS2CBSettings.CompanyDataDir, "")
        Catch ex As Exception
            Throw New Exception("Unable to start PPS", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Try of its own, so settings lookup errors reach the public StartPPS wrapper.
    ''' </summary>
    Private Shared Sub StartPPS(ByVal Argument As String)
        StartDOSProgram(GetPPSDOSExePath(PPS2CBSettings.GetPPSExeFileName), PPS2CBSettings.CompanyDataDir, Argument)
    End Sub

    Public Shared Sub StartPPS()
        Try
            StartPPS("ppsflt")
        Catch ex As Exception
            Throw New Exception("Unable to start PPS", ex)
        End Try
    End Sub


    Public Shared Sub StartPriceCalc(ByVal user As ASInterfaces.UserInterfaces.IUser)
        Try
            Dim priceCalcFileName = PPS2CBSettings.GetPPSPriceCalcFileName
            Dim priceCalcCommandLine = PPS2CBSettings.GetPPSPriceCalcCommandLine(user)
            StartDOSProgram(GetPPSDOSExePath(priceCalcFileName), PPS2CBSettings.CompanyDataDir, priceCalcCommandLine)
        Catch ex As Exception
            Throw New Exception("Unable to start PriceCalc", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Unlike its siblings, this reports failures in a message box instead of rethrowing, so
    ''' callers never receive an exception.
    ''' </summary>
    Public Shared Sub StartPPSMisc(ByVal user As ASInterfaces.UserInterfaces.IUser)
        Try
            If user Is Nothing Then
                user = PPS2CBSettings.GetCurrentUser()

            End If
            Dim miscFileName = PPS2CBSettings.GetPPSMiscFileName
            Dim miscCommandLine = PPS2CBSettings.GetPPSMiscCommandLine(user)
            StartDOSProgram(GetPPSDOSExePath(miscFileName), PPS2CBSettings.CompanyConfigurationDir(user.CurrentAccount), miscCommandLine)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unable to start PPS Miscellaneous")
        End Try
    End Sub

End Class
