' Exposes application and tray settings as shared properties, each mapped to one fixed section,
' subsection and key pair in the MSettingsManager singleton, so callers never build keys
' themselves. Getters wrap the read in Try/Catch and return a per-property default when the read
' or conversion fails. Setters call SaveSetting with no Try/Catch, so write errors reach the
' caller. For several flags a companion HasValue property first checks that the stored text is
' non-empty, and the main getter converts the value only when that check passes.
Imports ASIoUtility


Public Class TraySettings

    Shared Property TrayVersion() As String
        Get
            Dim result As String = ""

            Try

                ' An absent key yields the empty default passed here, so callers cannot tell
                ' "never written" from "written as empty".
                result = MSettingsManager.Instance.GetSetting("SELNOTIX", "PPSTray", "VersingString", "")

            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal value As String)
            ' Uses the same section, subsection and key as the getter, so a value written here is
            ' read back unchanged.
            MSettingsManager.Instance.SaveSetting("SELNOTIX", "PPSTray", "VersingString", value)
        End Set
    End Property
    Shared Property CurrentVersion() As String
        Get
            Dim result As String = ""

            Try

                result = MSettingsManager.Instance.GetSetting("PPS", "PPS32", "Currentversion", "")

            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal value As String)
            MSettingsManager.Instance.SaveSetting("PPS", "PPS32", "Currentversion", value)
        End Set
    End Property

    Shared Property TrayGuid As String
        Get
            ' Unlike the other getters, this goes straight to the manager with no Try/Catch, so
            ' any exception it raises reaches the caller.
            Return MSettingsManager.Instance.TrayGuid
        End Get
        Set(value As String)
            MSettingsManager.Instance.TrayGuid = value
        End Set
    End Property

    Shared Property ShowPPSStartIcon() As Boolean
        Get
            ' Opt-out flag: it starts True and only an explicit "NO" turns it off.
            Dim result As Boolean = True

            Try
                ' The comparison ignores case, so "no" also gives False, while an empty, missing
                ' or unrecognised value such as "maybe" keeps the default True.
                If MSettingsManager.Instance.GetSetting("PPS", "PPS", "SHOW_PPS_START_ICON", "").ToUpper = "NO" Then
                    result = False
                End If

            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal value As Boolean)
            ' Writes "YES" or "NO", the form the getter checks for.
            MSettingsManager.Instance.SaveSetting("PPS", "PPS", "SHOW_PPS_START_ICON", (IIf(value = True, "YES", "NO")))
        End Set
    End Property

    Shared Property LogStartAndTimerActions() As Boolean
        Get
            Dim result As Boolean = False

            Try
                ' The read supplies "FALSE" as its own default, and only "TRUE" in any case gives
                ' True. The setter writes value.ToString.ToUpper, which is "TRUE" or "FALSE", so a
                ' saved value round-trips.
                result = IIf(MSettingsManager.Instance.GetSetting("SELNOTIX", "PPSTray", "LogStartAndTimerActions", "FALSE").ToUpper = "TRUE", True, False)

            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal value As Boolean)
            MSettingsManager.Instance.SaveSetting("SELNOTIX", "PPSTray", "LogStartAndTimerActions", value.ToString.ToUpper)
        End Set
    End Property

    Shared Property PPS32UpdFileLength() As Long
        Get
            Dim result As Long = 0

            Try
                Dim SettingsValue As String = MSettingsManager.Instance.GetSetting("PPS32", "Update", "pps32upd", "")

                ' IsNumeric guards the implicit string-to-Long conversion, so an empty or
                ' non-numeric value leaves 0. A numeric string too large for Long makes the
                ' conversion throw, and the Catch also leaves 0.
                If IsNumeric(SettingsValue) = True Then
                    result = SettingsValue
                End If

            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal value As Long)
            MSettingsManager.Instance.SaveSetting("PPS32", "Update", "pps32upd", value.ToString)
        End Set
    End Property

    Shared Property PPS32UpdFileTime() As Double
        Get
            Dim result As Double = 0

            Try
                Dim SettingsValue As String = MSettingsManager.Instance.GetSetting("PPS32", "Update", "pps32updTime", "")

                ' Same guard as the file length: for example, "abc" leaves 0 and "1234.5" is
                ' stored into the Double.
                If IsNumeric(SettingsValue) = True Then
                    result = SettingsValue
                End If

            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal value As Double)
            MSettingsManager.Instance.SaveSetting("PPS32", "Update", "pps32updTime", value.ToString)
        End Set
    End Property

    Shared ReadOnly Property EnableFlightListHasValue() As Boolean 'PPS Flight List Setting
        Get
            Dim result As Boolean = False

            Try
                ' True exactly when the stored text is non-empty, so EnableFlightList's getter
                ' skips the conversion for a missing key.
                result = MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "ENABLEFLIGHTLIST", "").Length > 0
            Catch err As Exception
            End Try

            Return result
        End Get
    End Property

    Shared Property EnableFlightList() As Boolean 'PPS Flight List Setting
        Get
            ' Defaults to True when the key is absent or unparsable.
            Dim result As Boolean = True

            Try
                If EnableFlightListHasValue() Then
                    ' Convert.ToBoolean accepts "True" or "False" in any case. Any other text
                    ' throws FormatException, which is swallowed, so the result stays True.
                    result = Convert.ToBoolean(MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "ENABLEFLIGHTLIST", ""))
                End If
            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal Value As Boolean)
            ' Convert.ToString on a Boolean writes "True" or "False", which Convert.ToBoolean
            ' reads back.
            MSettingsManager.Instance.SaveSetting("PPS", "FLIGHTLIST", "ENABLEFLIGHTLIST", Convert.ToString(Value))
        End Set
    End Property

    Shared ReadOnly Property FlightListPeriodeSelectedHasValue() As Boolean 'PPS Flight List Setting
        Get
            Dim result As Boolean = False

            Try
                result = MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "PERIODESELECTED", "").Length > 0
            Catch err As Exception
            End Try

            Return result
        End Get
    End Property

    Shared Property FlightListPeriodeSelected() As String 'PPS Flight List Preffered Search periode 
        Get
            Dim result As String = ""

            Try
                ' Has no converted default: it returns the stored text or "".
                ' FlightListPeriodeSelectedHasValue lets callers test for presence separately.
                result = MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "PERIODESELECTED", "")
            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal Value As String)
            MSettingsManager.Instance.SaveSetting("PPS", "FLIGHTLIST", "PERIODESELECTED", Value)
        End Set
    End Property

    Shared ReadOnly Property FlightListDraftFlightsCleanUpActiveHasValue() As Boolean 'PPS Flight List Draft flight cleanup active setting
        Get
            Dim result As Boolean = False

            Try
                result = MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "DRAFTFLIGHTSCLEANUPACTIVE", "").Length > 0
            Catch err As Exception
            End Try

            Return result
        End Get
    End Property

    Shared Property FlightListDraftFlightsCleanUpActive() As Boolean 'PPS Flight List Draft flight cleanup active setting
        Get
            ' Same pattern as EnableFlightList: a missing or invalid value means cleanup is
            ' active.
            Dim result As Boolean = True

            Try
                If FlightListDraftFlightsCleanUpActiveHasValue() Then
                    result = Convert.ToBoolean(MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "DRAFTFLIGHTSCLEANUPACTIVE", ""))
                End If
            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal Value As Boolean)
            MSettingsManager.Instance.SaveSetting("PPS", "FLIGHTLIST", "DRAFTFLIGHTSCLEANUPACTIVE", Convert.ToString(Value))
        End Set
    End Property

    Shared ReadOnly Property FlightListDraftFlightsCleanUpHasValue() As Boolean 'PPS Flight List Draft flight cleanup default setting
        Get
            Dim result As Boolean = False

            Try
                result = MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "DRAFTFLIGHTSCLEANUP", "").Length > 0
            Catch err As Exception
            End Try

            Return result
        End Get
    End Property

    Shared Property FlightListDraftFlightsCleanUp() As Integer 'PPS Flight List Draft flight cleanup default setting
        Get
            ' Defaults to 0 when the key is missing or invalid.
            Dim result As Integer = 0

            Try
                If FlightListDraftFlightsCleanUpHasValue() Then
                    ' Convert.ToInt32 rejects non-integer text such as "7.5" or "abc" with a
                    ' FormatException, and a number beyond Int32 range with an OverflowException.
                    ' Both are caught, leaving 0.
                    result = Convert.ToInt32(MSettingsManager.Instance.GetSetting("PPS", "FLIGHTLIST", "DRAFTFLIGHTSCLEANUP", ""))
                End If
            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal Value As Integer)
            MSettingsManager.Instance.SaveSetting("PPS", "FLIGHTLIST", "DRAFTFLIGHTSCLEANUP", Convert.ToString(Value))
        End Set
    End Property

    Shared ReadOnly Property UseNewCodeRegSystemHasValue() As Boolean 'PPS Security New Code Reg System Usage setting
        Get
            Dim result As Boolean = False

            Try
                result = MSettingsManager.Instance.GetSetting("PPS", "SECURITY", "USENEWCODEREGSYSTEM", "").Length > 0
            Catch err As Exception
            End Try

            Return result
        End Get
    End Property

    Shared Property UseNewCodeRegSystem() As Boolean 'PPS Security New Code Reg System Usage setting
        Get
            ' Unlike the flight list flags, this defaults to False, so the new system is used only
            ' when "True" is stored explicitly.
            Dim result As Boolean = False

            Try
                If UseNewCodeRegSystemHasValue() Then
                    result = Convert.ToBoolean(MSettingsManager.Instance.GetSetting("PPS", "SECURITY", "USENEWCODEREGSYSTEM", ""))
                End If
            Catch err As Exception
            End Try

            Return result
        End Get
        Set(ByVal Value As Boolean)
            MSettingsManager.Instance.SaveSetting("PPS", "SECURITY", "USENEWCODEREGSYSTEM", Convert.ToString(Value))
        End Set
    End Property
End Class
