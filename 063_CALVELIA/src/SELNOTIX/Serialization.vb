#Region " Imports "
Imports System.IO
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Soap
Imports CALVELIA.SELNOTIX
#End Region

Namespace SELNOTIX
Public Class Serialization

#Region " Class information "
    ' -------------------------------------------------------------------------------
    ' 
    ' Creation date : 02-22-2003 11:53
    ' 
    ' Description : Provides functions to save and load objects using serialisation.
    ' The implementation is not very sophisticated and works only for maps.
    ' Usage: 1) Save a XML file with the Name of the object type. ie Airport.xml containing
    ' the properties to save. (Use XML_Map for storing objects with mulitple primary keys, sql quailifiers)
    ' 2) Use Object property from returned values to get actual object.
    ' 
    ' -------------------------------------------------------------------------------
#End Region

#Region " Shared methods "
    Public Shared Sub SaveObjectToFile(ByVal ObjectToSave As Object, ByVal FileName As String)

        Dim formatter As New SoapFormatter
        Dim st As FileStream = New FileStream(FileName, FileMode.Create, FileAccess.Write)

        Try
            formatter.Serialize(st, ObjectToSave)
        Finally
            st.Close()
        End Try
    End Sub

    Public Shared Function LoadObjectFromFile(ByVal FileName As String) As Object

        Dim formatter As New SoapFormatter
        Dim st As FileStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)

        Try
            Return formatter.Deserialize(st)
        Finally
            st.Close()
        End Try
    End Function

    Public Shared Sub SaveObjectToDatabase(ByVal ObjectToSave As Object, ByVal APPNAME As String, ByVal OBJECTNAME As String)

        Dim formatter As New SoapFormatter
        Dim st As New MemoryStream

        formatter.Serialize(st, ObjectToSave)
        st.Seek(0, SeekOrigin.Begin)

        ' udfør SP
        Dim cn As System.Data.SqlClient.SqlConnection
        cn = CALVELIA.SELNOTIX.DataBase.SqlConnection(DataBases.selnotix)
        Dim cmd As _
            New System.Data.SqlClient.SqlCommand("sp_UpdateObject", cn)
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@OBJECT", _
            SqlDbType.Binary, st.ToArray.Length).Value = st.ToArray()

        cmd.Parameters.Add("@APPNAME", _
            SqlDbType.VarChar, 100).Value = APPNAME

        cmd.Parameters.Add("@OBJECTNAME", _
            SqlDbType.VarChar, 100).Value = OBJECTNAME

        Try
            cmd.ExecuteNonQuery()
        Finally
            cn.Close()
        End Try

    End Sub

    Public Shared Function LoadObjectFromDatabase(ByVal AppName As String, ByVal ObjectName As String) As Object

        ' Open connection.
        Dim cn As System.Data.SqlClient.SqlConnection
        cn = DataBase.SqlConnection(DataBases.selnotix)

        Dim dr As System.Data.SqlClient.SqlDataReader = Nothing
        Dim mydata As Byte()
        Try
            ' Load data
            Dim sqlcmd As New System.Data.SqlClient.SqlCommand("SELECT TOP 1 OBJECT FROM OBJECTDB WHERE APPNAME=@APPNAME AND OBJECTNAME=@OBJECTNAME", cn)
            sqlcmd.Parameters.AddWithValue("@APPNAME", If(AppName, ""))
            sqlcmd.Parameters.AddWithValue("@OBJECTNAME", If(ObjectName, ""))
            dr = sqlcmd.ExecuteReader()
            ' Jump to first (and only) record; with none, Nothing is returned
            If Not dr.Read() Then Return Nothing

            mydata = dr("OBJECT")
        Finally
            If dr IsNot Nothing Then dr.Close()
            cn.Close()
        End Try

        Dim st As New MemoryStream
        st.Write(mydata, 0, mydata.Length)
        st.Seek(0, SeekOrigin.Begin)

        ' Instanicer formatter
        Dim formatter As New SoapFormatter
        Return formatter.Deserialize(st)

    End Function
#End Region

End Class
End Namespace
