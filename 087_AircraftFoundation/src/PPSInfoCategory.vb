''' <summary>
''' Nine services each get Name, Phone, Fax and Remark in that order, so service n starts at 4n, for
''' example FuelName is 20; Remarks closes the list at 36.
''' </summary>
Public Enum PPSInfoCategory
    HandlingName
    HandlingPhone
    HandlingFax
    HandlingRemark
    AISName
    AISPhone
    AISFax
    AISRemark
    METName
    METPhone
    METFax
    METRemark
    CateringName
    CateringPhone
    CateringFax
    CateringRemark
    MaintenanceName
    MaintenancePhone
    MaintenanceFax
    MaintenanceRemark
    FuelName
    FuelPhone
    FuelFax
    FuelRemark
    Hotel1Name
    Hotel1Phone
    Hotel1Fax
    Hotel1Remark
    Hotel2Name
    Hotel2Phone
    Hotel2Fax
    Hotel2Remark
    CustomsName
    CustomsPhone
    CustomsFax
    CustomsRemark
    Remarks
End Enum
