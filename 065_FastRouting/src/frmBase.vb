''' <summary>
''' The base of FastRouting's dialogs.
''' </summary>
Public Class frmBase

    ''' <summary>The airways through a navigation point, as the main form's map lists them.</summary>
    Protected Function GetAwysFromNavItem(ByVal Item As SelnoTix.Legacy.MapItems.clsMapItem) As String
        Return CType(clsMain.MainForm, frmMain).GetAwysFromNavItem(Item)
    End Function

End Class
