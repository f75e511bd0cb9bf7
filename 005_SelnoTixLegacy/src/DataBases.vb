Public Enum DataBases
    wx
    sms
    selnotix
    crewbriefing
    files
    hotline
    ftplog
    fax
    aftn
    CB_CrewBriefingMaxPcktSz
    acukwik
    apg
    TempWX_2 'Not a database (Just Files being written), Doing a UNC mapping 
    ''' <summary>
    ''' TempWX_2 is 12, so 13 has no member, and FPL is 14.
    ''' </summary>
    FPL = 14
    ASDataTrans
    AS_DB
    DrasaVia
    PLANNINGAPP
    SELNOTIX_WEB
End Enum
