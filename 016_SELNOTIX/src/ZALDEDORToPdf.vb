' Builds a PDF through a wrapped AS_FltInfoPdf document and writes it to disk. Each constructor
' registers the DynamicPDF license and then builds that document from one of three inputs: text
' and images with Boolean permissions, "0"/"1" permission strings, or a hashtable of all
' parameters. The CreatePdfFile overloads choose a target folder, create it if needed, build the
' full file name and draw the document there. Dispose releases the wrapped document, so callers
' should dispose this object after drawing.
Imports System.IO
Imports SelnoTix.Legacy

Public Class ZALDEDORToPdf : Implements IDisposable

    Private g_oPdfDoc As AS_FltInfoPdf = Nothing

    Public Sub New(ByVal sGeneralTerminalOrPPSText As String _
                   , ByVal sSignatureBase64 As String _
                   , ByVal sCompanyLogoBase64 As String _
                   , ByVal sPPSDir As String _
                   , ByVal boParameterStringSource As Boolean _
                   , Optional ByVal sgGraphicsTargetHeight As Single = 0 _
                   , Optional ByVal boAllowPrint As Boolean = True _
                   , Optional ByVal boAllowEdit As Boolean = True _
                   , Optional ByVal boAllowCopy As Boolean = True _
                   , Optional ByVal boAddWatermark As Boolean = False)

        ' The license key is registered before the document object is created. All three
        ' constructors repeat this step first.
        ceTe.DynamicPDF.Document.AddLicense(SelnoTixSettings.CeTeDynamicPdfLicenceKey)
        ' The Boolean permission and watermark flags are passed through unchanged, in the same
        ' order as they are received.
        g_oPdfDoc = New AS_FltInfoPdf(sGeneralTerminalOrPPSText _
                                      , sSignatureBase64 _
                                      , sCompanyLogoBase64 _
                                      , sPPSDir _
                                      , sgGraphicsTargetHeight _
                                      , 0 _
                                      , boAllowPrint _
                                      , boAllowEdit _
                                      , boAllowCopy _
                                      , boAddWatermark)
    End Sub

    Public Sub New(ByVal sFileName As String _
                   , ByVal sPPSDir As String _
                   , Optional ByVal sAllowPrint_Value0or1 As String = "1" _
                   , Optional ByVal sAllowEdit_Value0or1 As String = "1" _
                   , Optional ByVal sAllowCopy_Value0or1 As String = "1" _
                   , Optional ByVal sAddWatermark_Value0or1 As String = "0")
        ' LEGACY
        ceTe.DynamicPDF.Document.AddLicense(SelnoTixSettings.CeTeDynamicPdfLicenceKey)
        ' These defaults allow print, edit and copy, with no watermark. The string arguments below
        ' can only switch a default away from this state.
        Dim boAllowPrint = True
        Dim boAllowEdit = True
        Dim boAllowCopy = True
        Dim boAddWatermark = False

        ' Only the exact string "0" turns a permission off. Any other value, such as "false" or
        ' "", leaves it allowed. The watermark, in contrast, is added only for the exact string
        ' "1".
        If sAllowPrint_Value0or1 = "0" Then
            boAllowPrint = False
        End If
        If sAllowEdit_Value0or1 = "0" Then
            boAllowEdit = False
        End If
        If sAllowCopy_Value0or1 = "0" Then
            boAllowCopy = False
        End If
        If sAddWatermark_Value0or1 = "1" Then
            boAddWatermark = True
        End If
        g_oPdfDoc = New AS_FltInfoPdf(True, sPPSDir, boAllowPrint, boAllowEdit, boAllowCopy, boAddWatermark)
    End Sub

    Public Sub New(htAllParams As Hashtable _
                   , ByVal sPPSDir As String)

        ceTe.DynamicPDF.Document.AddLicense(SelnoTixSettings.CeTeDynamicPdfLicenceKey)
        g_oPdfDoc = New AS_FltInfoPdf(True, sPPSDir, htAllParams)
    End Sub

    Public Function CreatePdfFile(Optional ByVal sTargetDir As String = "") As String
        Dim sMyDocDir As String = "" ' Documents directory of current user
        Dim sTrgtTmpDir As String = "" ' Target folder in My Documents for temporary files
        Dim sPdfFName As String = "" ' Name of the resulting pdf file. 

        ' An empty sTargetDir falls back to a PPSToPdf subfolder under the current user's My
        ' Documents folder.
        If sTargetDir.Length <= 0 Then

            Dim o_d As DirectoryInfo = Nothing
            Try
                o_d = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
            Catch ex As Exception
                Throw New Exception("Failed to create DirectoryInfo object for ''My Documents'' folder")
            End Try

            Try
                sMyDocDir = o_d.FullName
            Catch ex As Exception
                Throw New Exception("Failed to get path to ''My Documents'' folder")
            End Try


            sTrgtTmpDir = sMyDocDir & "\" & "PPSToPdf\"

        End If

        If sTargetDir.Length > 0 Then
            sTrgtTmpDir = sTargetDir
            ' A backslash is appended when it is missing, so that the file name concatenated later
            ' forms a path. For example, "C:\out" becomes "C:\out\". This Substring call is
            ' reached only for a non-empty string.
            If sTrgtTmpDir.Substring(sTrgtTmpDir.Length - 1) <> "\" Then
                sTrgtTmpDir = sTrgtTmpDir & "\"
            End If
        End If

        EnsureFldrExistance(sTrgtTmpDir)

        ' The name carries a timestamp with fourteen digits down to the second. Two calls within
        ' the same second therefore produce the same name.
        sPdfFName = sTrgtTmpDir & "PPS_To_PDF" & DateTime.Now.ToString("_yyyyMMddHHmmss") & ".pdf"

        ' Draw and save pdf
        g_oPdfDoc.OutputDynPdfDoc.Draw(sPdfFName)

        Return sPdfFName
    End Function

    Public Function CreatePdfFile(ByVal htAllParams As Hashtable _
                   , Optional ByVal sTargetDir As String = "") As String
        '
        ' The name of the output pdf file is taken from the htAllParams collection, NOT the targetDir
        '
        Dim sMyDocDir As String = "" ' Documents directory of current user
        Dim sTrgtTmpDir As String = "" ' Target folder in My Documents for temporary files
        Dim sPdfFName As String = "" ' Name of the resulting pdf file. 

        If sTargetDir.Length <= 0 Then

            Dim o_d As DirectoryInfo = Nothing
            Try
                o_d = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
            Catch ex As Exception
                Throw New Exception("Failed to create DirectoryInfo object for ''My Documents'' folder")
            End Try

            Try
                sMyDocDir = o_d.FullName
            Catch ex As Exception
                Throw New Exception("Failed to get path to ''My Documents'' folder")
            End Try


            sTrgtTmpDir = sMyDocDir & "\" & "PPSToPdf\"

        End If

        If sTargetDir.Length > 0 Then
            sTrgtTmpDir = sTargetDir
            If sTrgtTmpDir.Substring(sTrgtTmpDir.Length - 1) <> "\" Then
                sTrgtTmpDir = sTrgtTmpDir & "\"
            End If
        End If

        EnsureFldrExistance(sTrgtTmpDir)

        ' The file name comes from the "sPdfFileName" key, and sTargetDir only supplies the
        ' folder. If that key is missing, calling ToString on Nothing throws.
        sPdfFName = sTrgtTmpDir & htAllParams("sPdfFileName").ToString()

        ' Draw and save pdf
        g_oPdfDoc.OutputDynPdfDoc.Draw(sPdfFName)

        Return sPdfFName
    End Function

    Public Sub EnsureFldrExistance(ByVal sFldrPath As String)
        ' The folder is created only when it does not already exist. Directory.CreateDirectory
        ' also creates any missing parent folders.
        Dim o_d As DirectoryInfo = New DirectoryInfo(sFldrPath)
        Try
            If Not o_d.Exists Then
                Directory.CreateDirectory(sFldrPath)
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a new exception whose message names the problem path.
            Throw New Exception("Folder existance problem:" & vbCrLf & vbCrLf & "'" & sFldrPath & "'")
        End Try

    End Sub

    ''' <summary>
    ''' The wrapped document is released only when disposing is True, which is the value the public
    ''' Dispose passes.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposing Then
            g_oPdfDoc?.Dispose()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Finalization is suppressed because cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub
End Class
