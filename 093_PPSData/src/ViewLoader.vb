' Reads the FRViews.XML view definitions and returns them as a hashtable of clsView objects keyed
' by view name. The assets directory is tried first, then the CBPlanning program directory. If
' neither has the file, an empty table is returned. Any failure is rethrown wrapped with the
' message GeneralData.
Imports System.IO
Imports System.Xml

Imports ASIoUtility.IO.Compression
Imports SelnoTix.Legacy.EApplicationAccessor
Imports ASConfigurations
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Legacy.PPS2CBSettings
Imports SelnoTix.Legacy.GeneralData.Constants
Imports SelnoTix.Utility.ASIoUtility
Public Class ViewLoader

#Region "PPS Views/0.3.49/Deployment/Code Implementation"
    Public Shared Function LoadViews() As Hashtable
        Dim xmlViewDoc As XmlDocument = New XmlDocument()
        Dim ItermType As Integer
        Dim views As Hashtable = New Hashtable
        Dim _tmpView As clsView
        Dim nodes As XmlNode

        Dim fileName As String

        Try
            fileName = Path.Combine(AssetsDir(Nothing), "FRViews.XML")

            If Not File.Exists(fileName) Then

                fileName = Path.Combine( _
                            CType(SelnoTix.Legacy.EApplicationAccessor.GenericInstance.ApplicationSettings.GetProgramFilesDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSPrograms.CBPlanning), SelnoTix.Utility.ASIoUtility.ASPath).Path, _
                              "FRViews.XML")

                If Not File.Exists(fileName) Then
                    Return views
                End If
            End If

            xmlViewDoc.Load(fileName)

            nodes = xmlViewDoc.SelectSingleNode("dataroot/FRViews")

            ' Each child of dataroot/FRViews is one view; if that node is absent, nodes is Nothing
            ' and the error that follows is wrapped below.
            For ItermType = 0 To nodes.ChildNodes.Count - 1

                _tmpView = New clsView(nodes.ChildNodes(ItermType))

                'Workaround for XML failure
                If _tmpView.Name.ToUpper = "EROPS" Then _tmpView.Name = "EROPS/ETOPS"

                'Add it to the list
                Dim t As String = _tmpView.Name
                ' When two views share a name, the first one read is kept and later ones are
                ' dropped; the EROPS rename happens before this check.
                If Not views.ContainsKey(t) Then
                    views.Add(t, _tmpView)
                End If

            Next


        Catch exc As Exception
            Throw New Exception("GeneralData", exc)
        End Try
        Return views
    End Function
#End Region
End Class
