' Dispatches loading of SID/STAR closure records to the reader for the requested load method and
' passes on the current user. Only the CSV method is handled, so any other method returns Nothing.
Imports SelnoTix
Imports PPSData.FastroutingData.Enums

Public Class clsSIDSTARAvlbFile
    Private m_CurrentUser As ASInterfaces.UserInterfaces.IUser
    Public Sub New(User As ASInterfaces.UserInterfaces.IUser)
        m_CurrentUser = User
    End Sub

    Public Function Load(ByVal Method As FastroutingData.Enums.NAVLoadMethod) As List(Of Legacy.NavItems.clsSIDSTARClosure)
        Try
            Select Case Method
                Case NAVLoadMethod.CSV
                    Dim myCSVFile As New clsSIDSTARAvlbCSV(m_CurrentUser)
                    Return myCSVFile.Load
            End Select
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
        Return Nothing
    End Function

End Class
