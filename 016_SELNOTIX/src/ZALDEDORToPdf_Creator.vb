Imports System.IO
Imports SelnoTix.Legacy

''' <summary>
''' The constructors build the PDF and store its full path. Printing and opening then act on that
''' path and throw if it is empty.
''' </summary>
Public Class ZALDEDORToPdf_Creator
    Private g_sPdfFileName As String = ""
    ''' <summary>
    ''' The parameter file and the text source have fixed names in PPS2PDFTempDir, resolved when the
    ''' instance is created.
    ''' </summary>
    Private g_sParameterFileName As String = IO.Path.Combine(MFileLocationsManager.Instance().PPS2PDFTempDir(), "PPS2PdfP.txt")
    Private g_sPPSTxtSrcFileName As String = IO.Path.Combine(MFileLocationsManager.Instance().PPS2PDFTempDir(), "PPSText.txt")
    Private g_sPPSDir As String = ""

    ''' <summary>
    ''' Values match sPdfType text by name, case-insensitively, through PdfType_StrToEnum.
    ''' </summary>
    Enum enPdfTypes
        GeneralPPSTextFormatText = 0
        PPSFlightLog = 1
        FullATCICAOForm = 2
    End Enum

#Region "public readonly properties"
    Public ReadOnly Property PdfFullFileName As String
        Get
            Return g_sPdfFileName
        End Get
    End Property

    Public ReadOnly Property ParameterFullFileName As String
        Get
            Return g_sParameterFileName
        End Get
    End Property

    Public ReadOnly Property PPSTxtSrcFullFileName As String
        Get
            Return g_sPPSTxtSrcFileName
        End Get
    End Property

    Public ReadOnly Property PPSDir As String
        Get
            Return g_sPPSDir
        End Get
    End Property
#End Region

    ' This constructor generates the pdf DOM and saves it to disk. 
    ' *** Parameters are taken directly from the source text 
    Public Sub New(ByVal sPPSDir As String _
                   , ByVal sGeneralTerminalOrPPSText As String _
                   , Optional ByVal sgGraphicsTargetHeight As Single = 0 _
                   , Optional ByVal sTargetDir As String = "" _
                   , Optional ByVal boAllowPrint As Boolean = True _
                   , Optional ByVal boAllowEdit As Boolean = True _
                   , Optional ByVal boAllowCopy As Boolean = True _
                   , Optional ByVal boWatermarkTxt As Boolean = False)

        g_sPPSDir = sPPSDir
        ' Create a pdf file, save it and draw it
        g_sPdfFileName = GeneratePdf(sGeneralTerminalOrPPSText _
                                     , sPPSDir _
                                     , sgGraphicsTargetHeight _
                                     , sTargetDir _
                                     , boAllowPrint _
                                     , boAllowEdit _
                                     , boAllowCopy _
                                     , boWatermarkTxt)
    End Sub

    ' This constructor generates the pdf DOM and saves it to disk. 
    ' *** Parameters are taken from the parameter file, if not passed as a hash table argument 
    Public Sub New(ByVal sPPSDir As String _
                   , ByVal boOverrideDefaultIfTargetDirSpecified As Boolean _
                   , Optional ByVal sTargetDir As String = "" _
                   , Optional ByVal params As Hashtable = Nothing)

        ' If all parameters are not passed as argument(s), extract them from PPS2PdfP.txt
        Dim ht As Hashtable
        ' A supplied hashtable replaces the parameter file entirely, and the file is then not
        ' read.
        If params Is Nothing Then
            ht = GetValuesFromPPSParamsFile()
        Else
            ht = params
        End If
        ' Both checks throw instead of returning False, so an invalid name surfaces as an
        ' exception. A missing "sPdfFileName" key throws on ToString.
        If IsFileNameValid(ht("sPdfFileName").ToString()) AndAlso IsFileTypeExtensionPdf(ht("sPdfFileName").ToString()) Then
            If UCase(ht("sPdfType").ToString()) <> UCase("FullATCICAOForm") Then
                ' Create the pdf file based on the tmp PPS text record file only if FullATCICAOForm is NOT desired.
                ' If FullATCICAOForm is desired, all data has been extracted from PPS2PDFP.txt only!!!
                If Not (New FileInfo(PPSTxtSrcFullFileName).Exists) Then Throw New Exception("PPS text source file not found:" & vbCrLf & vbCrLf & "'" & PPSTxtSrcFullFileName & "'")
            End If
            g_sPPSDir = sPPSDir
            g_sPdfFileName = GeneratePdf(ht, sPPSDir, sTargetDir)
        End If
    End Sub

    Public Function IsFileNameValid(ByVal sFileName As String) As Boolean
        Dim bIsValid As Boolean = False

        If Len(sFileName) <= 0 Then
            Throw New Exception("File name cannot be an empty string")
        End If

        Try
            ' GetInvalidFileNameChars includes \ and /, so the value must be a bare file name with
            ' no folder part.
            If sFileName.IndexOfAny(Path.GetInvalidFileNameChars) > -1 Then
                Throw New Exception("A file name cannot contain any of the following characters: \/*?""<>|")
            Else
                bIsValid = True
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return bIsValid
    End Function

    Public Function IsFileTypeExtensionPdf(ByVal sFileName As String) As Boolean
        Dim bIsPdfType As Boolean = False

        Try
            ' The comparison ignores case, so "LOG.PDF" passes.
            If Right(LCase(sFileName), 4) <> ".pdf" Then
                Throw New Exception("File extension must be '.pdf'")
            Else
                bIsPdfType = True
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return bIsPdfType
    End Function

    Public Sub PrintPdfSilentlyViaDefaultReader()
        If g_sPdfFileName <> "" Then

            Dim oProcStartInfo = New System.Diagnostics.ProcessStartInfo()
            ' The "print" verb goes through the shell file association and so needs
            ' UseShellExecute. Process.Start returns without waiting for printing to finish.
            oProcStartInfo.Verb = "print"
            oProcStartInfo.WindowStyle = ProcessWindowStyle.Hidden
            oProcStartInfo.FileName = g_sPdfFileName
            oProcStartInfo.UseShellExecute = True
            System.Diagnostics.Process.Start(oProcStartInfo)

        Else : Throw New Exception("No pdf file name")
        End If
    End Sub

    Public Function LaunchPdfInDefaultReader() As String
        Dim sPdfFilePath As String = ""
        If g_sPdfFileName <> "" Then

            ' On .NET Framework this overload uses the shell, opening the file in the application
            ' associated with .pdf.
            System.Diagnostics.Process.Start(g_sPdfFileName)
            sPdfFilePath = g_sPdfFileName

        Else : Throw New Exception("No pdf file name")
        End If

        Return sPdfFilePath
    End Function

    ' This function acquires info for the pdf from a text file. The info in that file can be either shared via 
    ' the email or stored for use during an external audit
    Private Function GetValuesFromPPSParamsFile() As Hashtable
        Dim htRetList As New Hashtable
        If (New FileInfo(g_sParameterFileName).Exists) Then

            ' Lines are split on CR LF only, so a file with LF-only line endings is read as one
            ' line. Trim removes blank lines at the ends, but an inner blank line yields an empty
            ' name, which AddParam rejects.
            Dim sParamTxt As String = Trim(File.ReadAllText(g_sParameterFileName))
            Dim alParams As New ArrayList
            alParams.AddRange(Split(sParamTxt, Chr(13) & Chr(10)))
            Dim sParName As String = ""
            Dim sParValue As String = ""
            Dim nPos As Integer = 0
            For Each sPar As String In alParams
                ' The split happens at the first space, so values may contain spaces. For
                ' "sPPSName X", InStr returns 9, the name is Substring(0, 8) and the value starts
                ' at index 9.
                nPos = InStr(sPar, " ")
                If nPos = 0 Then
                    ' Parameter has no value, only name
                    sParName = sPar
                    sParValue = ""
                Else
                    ' Parameter has both name and value
                    sParName = sPar.Substring(0, nPos - 1)
                    sParValue = sPar.Substring(nPos)
                End If

                ' A repeated parameter name makes Hashtable.Add throw.
                AddParam(sParName, sParValue, htRetList)

            Next
        Else : Throw New Exception("Parameter file not found:" & vbCrLf & vbCrLf & "'" & ParameterFullFileName & "'")
        End If

        Return htRetList
    End Function

    ' This function takes a parameter name and value pair and builds a tag and value pair into a hash table. 
    ' The parameter name is found scquired from the collection by matching it to its corresponding tag. If the tag  name exists,
    ' it means the parameter name is not unique, otherwise, it is unique.
    Public Sub AddParam(ByVal sParamName As String, ByVal sParamValue As String, ByRef htParams As Hashtable)
        ' Only the names listed here are accepted; any other name throws. "sSpecialTargetFolder"
        ' is not among them, so a parameter file can never supply it.
        Select Case sParamName
            Case "sPdfFileName", "sPdfType", "sPPSName" : htParams.Add(sParamName, sParamValue)
            Case "sDepAPT", "sSTD", "sDestAPT", "sTOA", "sATCID", "sATCRule", "sATCType" _
                , "sATCNum", "sATCWake", "sATCEqui", "sATCSSR", "sATCDep", "sATCTime" _
                , "sATCSpeed", "sATCFL", "sATCRoute", "sATCDest", "sATCEET", "sATCAlt1" _
                , "sATCAlt2", "sATCInfo", "sATCEndu", "sATCPers", "sATCRadi", "sATCSurv" _
                , "sATCJack", "sATCDing", "sATCCap", "sATCCover", "sATCColo", "sATCAcco" _
                , "sATCRem", "sATCPIC" : htParams.Add(sParamName, sParamValue)
            ' The short file names are stored under the longer keys that GeneratePdf reads.
            Case "sAP", "sAE", "sAC", "sAW"
                Select Case sParamName
                    Case "sAP" : htParams.Add("sAllowPrint", sParamValue)
                    Case "sAE" : htParams.Add("sAllowEdit", sParamValue)
                    Case "sAC" : htParams.Add("sAllowCopy", sParamValue)
                    Case "sAW" : htParams.Add("sAddWatermark", sParamValue)
                End Select
            Case Else : Throw New Exception("PPS parameter file contains invalid parameter name:" & vbCrLf & vbCrLf & "'" & sParamName & "'")
        End Select
    End Sub

    ' This is a LEGACY method
    Private Function GeneratePdf(ByVal sGeneralTerminalOrPPSText As String _
                                 , ByVal sPPSDir As String _
                                 , Optional ByVal sgGraphicsTargetHeight As Single = 0 _
                                 , Optional ByVal sTargetDir As String = "" _
                                 , Optional ByVal boAllowPrint As Boolean = True _
                                 , Optional ByVal boAllowEdit As Boolean = True _
                                 , Optional ByVal boAllowCopy As Boolean = True _
                                 , Optional ByVal boAddWatermark As Boolean = False) As String


        ' This path passes no signature or logo.
        Dim oPdfToFile As New ZALDEDORToPdf(sGeneralTerminalOrPPSText, "", "", sPPSDir, True _
                                         , sgGraphicsTargetHeight _
                                         , boAllowPrint _
                                         , boAllowEdit _
                                         , boAllowCopy _
                                         , boAddWatermark)

        Return oPdfToFile.CreatePdfFile(sTargetDir)
    End Function

    Public Function GeneratePdf(ByVal htAllParams As Hashtable _
                                , ByVal sPPSDir As String _
                                , Optional ByVal sTargetDir As String = "") As String

        Dim sRes As String = ""
        ' PdfType_StrToEnum throws on unknown text, so the Case Else below is not reached by a bad
        ' type string. A missing "sPdfType" key throws on ToString.
        Dim pt As enPdfTypes = PdfType_StrToEnum(htAllParams("sPdfType").ToString())
        Dim sPdfFileName As String = ""
        If Not IsNothing(htAllParams("sPdfFileName")) Then
            sPdfFileName = htAllParams("sPdfFileName").ToString()
        End If
        ' sAllowPrint = 0 or 1, sAllowEidt = 0 or 1, sAllowCopy = 0 or 1, sAddWatermark = 0 or 1
        Dim sAllowPrint As String = "1"
        ' Printing stays allowed unless the value is exactly "0". The watermark is added only for
        ' exactly "1".
        If Not IsNothing(htAllParams("sAllowPrint")) Then
            If htAllParams("sAllowPrint").ToString() = "0" Then
                sAllowPrint = "0"
            End If
        End If
        Dim sAllowEdit As String = If(htAllParams("sAllowEdit") IsNot Nothing AndAlso htAllParams("sAllowEdit").ToString() = "0", "0", "1")
        Dim sAllowCopy As String = If(htAllParams("sAllowCopy") IsNot Nothing AndAlso htAllParams("sAllowCopy").ToString() = "0", "0", "1")
        Dim sAddWatermark As String = "0"
        If Not IsNothing(htAllParams("sAddWatermark")) Then
            If htAllParams("sAddWatermark").ToString() = "1" Then
                sAddWatermark = "1"
            End If
        End If

        Select Case pt
            Case enPdfTypes.GeneralPPSTextFormatText, enPdfTypes.PPSFlightLog
                Try
                    Dim pdf2file As New ZALDEDORToPdf(htAllParams("sPdfFileName").ToString(), sPPSDir, sAllowPrint, sAllowEdit, sAllowCopy, sAddWatermark)
                    sRes = pdf2file.CreatePdfFile(htAllParams, sTargetDir)

                Catch ex As Exception
                    Throw ex
                End Try

            Case enPdfTypes.FullATCICAOForm
                ' Here we build the entire ATC FPS form pdf from scratch
                Try
                    ' If the parameter collection contains all the commercial ATC FPS form info and we do
                    ' NOT have to use PPS '%' inserts, we do NOT need the gt..gr text lines anymore.
                    ' All parameters for the pdf should be contained in the PPS2PdfP.txt file.
                    Dim pdf2file As New ZALDEDORToPdf(htAllParams, sPPSDir)
                    ' The folder comes from "sSpecialTargetFolder" rather than sTargetDir.
                    ' CStr(Nothing) is "", so without that key the default My Documents\PPSToPdf\
                    ' is used.
                    sRes = pdf2file.CreatePdfFile(htAllParams, CStr(htAllParams("sSpecialTargetFolder")))
                Catch ex As Exception
                    Throw ex
                End Try

            Case Else
                Throw New Exception("Unknown pdf file type:" & vbCrLf & vbCrLf & "'" & htAllParams("sPdfType").ToString() & "'")

        End Select

        Return sRes
    End Function

    Public Function PdfType_StrToEnum(ByVal sTypeText As String) As enPdfTypes
        Dim enPT As enPdfTypes = enPdfTypes.GeneralPPSTextFormatText
        ' UCase on both sides makes the match ignore case.
        Select Case UCase(sTypeText)
            Case UCase("GeneralPPSTextFormatText")
                enPT = enPdfTypes.GeneralPPSTextFormatText
            Case UCase("PPSFlightLog")
                enPT = enPdfTypes.PPSFlightLog
            Case UCase("FullATCICAOForm")
                enPT = enPdfTypes.FullATCICAOForm
            Case Else
                Throw New Exception("Invalid pdf type: " & "'" & sTypeText & "'")
        End Select

        Return enPT
    End Function

End Class
