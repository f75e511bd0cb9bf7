''' <summary>
''' This file was created on 13.OCT.2009 as part of workitem 1118 (implement calling FSP-server via classlibrary)
''' The items in here were taken out from PPSEnums.vb as part of workitem 1118
''' </summary>
''' <remarks></remarks>
Public Enum PPSCommands
    ''' <summary>
    ''' Values are implicit from 0, so PPSAcftStandAlone is 8. Inserting a member shifts every later
    ''' value.
    ''' </summary>
    PPSWin
    PPSMisc
    PPSAcft
    PPSPriceWin
    PPSFLT
    PPSPrSet
    PPSWAUTO
    PPSSCH
    PPSAcftStandAlone
End Enum
