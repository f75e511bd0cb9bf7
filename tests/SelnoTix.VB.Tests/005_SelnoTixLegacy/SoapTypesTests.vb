Imports System.Xml.Serialization
Imports SelnoTix.Legacy.PPS2CBService

Namespace LegacySoapTypes
    ' J16: the PPS2CB data types keep the service's XML namespace and names.
    Public Class SoapTypesTests
        <Fact>
        Public Sub UploadResultGoesToXmlAndBack()
            Dim serializer As New XmlSerializer(GetType(UploadFlightResult))
            Dim writer As New StringWriter()
            serializer.Serialize(writer, New UploadFlightResult With {.TypeOfUpload = CBUploadType.CommitUnique, .Result = CBUploadResult.Failure, .CBFlightLogIdInt = 4711})
            Dim xml = writer.ToString()
            Assert.Contains("http://tempuri.org/", xml)
            Assert.Contains(">Failure</Result>", xml)

            Dim back = CType(serializer.Deserialize(New StringReader(xml)), UploadFlightResult)
            Assert.Equal(CBUploadType.CommitUnique, back.TypeOfUpload)
            Assert.Equal(4711, back.CBFlightLogIdInt)
        End Sub
    End Class
End Namespace
