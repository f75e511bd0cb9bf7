''' <summary>
''' This file was created on 19.OCT.2009 as part of workitem 1118 (implement calling FSP-server via classlibrary)
''' The items in here were taken out from PPSEnums.vb as part of workitem 1118
''' </summary>
''' <remarks></remarks>
Public Enum FileContentType
    ''' <summary>
    ''' Values are implicit from 0, so PdfProgram is 18. Inserting a member above any entry shifts
    ''' every later number.
    ''' </summary>
    PPSShareDirBase
    CommonAppDataDir
    UserTempDir
    InputDataDir
    PPSNameIcaoId
    PPSCommand
    PPSSharedMutex
    NavDataDir
    WxDataDir
    MetDataDir
    FastRoutingExeFilePath
    UniqueId
    FullAccountName
    DepartureTime
    PPSProgramFiles
    AcftName        'Workitem 11536: reading aircraft from registry
    AcftDirectoryPath
    TempDirectoryPath
    PdfProgram      'added 17.APR.2018 for workitem 11750 (calling "new" PPSPriceCalculator with PDF/PriceData from ATC6FS directly)
End Enum
