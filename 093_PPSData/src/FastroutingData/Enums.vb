' Groups small enumerations nested in one class, so callers write names such as
' Enums.NAVLoadMethod.CSV. Most of them name column positions in navigation, route, airport,
' airway, procedure and user tables. The rest are option sets for load methods, query kinds, ash
' levels and stored route types. Column numbering starts at 0, 1 or 4 depending on the table, so a
' value is only meaningful within its own layout.
Namespace FastroutingData
    Public Class Enums
        ''' <summary>
        ''' Numbering starts at 1, so an unset value of 0 matches no named load method; FileData
        ''' passes CSV when it loads SID/STAR availability.
        ''' </summary>
        Public Enum NAVLoadMethod
            Binary = 1
            Serialized
            Vista
            SQLExpress
            CSV
        End Enum

        ''' <summary>
        ''' Shares member names with NAVColumns but not their order: Name is 6 here and 8 in
        ''' NAVColumns, so a value taken from one enum must not index a row laid out by the other.
        ''' </summary>
        Public Enum NAVDataColumns
            Id = 0
            Icao
            Freq
            Lat
            Lon
            Var
            Name
            Type
            RecordId
            Cycle
            Area
            Fir
            Awy
            Number
            MinFl
            MaxFl
            SubType
            ContainsDigit
            RVSMEnEx
            MNPSEnEx
        End Enum

        Public Enum NAVColumns
            Id = 0
            Icao
            Freq
            Lat
            Lon
            Var
            Type
            Awy
            Name
            Nummer
            FIR
            RVSMEnEx
            MNPSEnEx
            RecordId
            Cycle
            Area
            MinFL
            MaxFl
            SubType
            ContainsDigit
        End Enum

        Public Enum CDRColumns
            Id = 0
            Air_Route_Id
            From_Point_Id
            To_Point_Id
            Min
            Max
            FS
            Availability
            Monday
            Tuesday
            Wednesday
            Thursday
            Friday
            Saturday
            Sunday
            CDR_Cat
            Route
            ValidFrom
            ValidTo
        End Enum

        Public Enum AptColumns
            Id = 0
            Iata
            Lat
            Lon
            Var
            Name
            Elev
            RwyL
            FIR
            IFR
            AirportOfEntry

        End Enum

        Public Enum AwyColumns
            ''' <summary>
            ''' Id and PtId are the first and second points of a segment. The values through CDR
            ''' (17) match AwySegmentColumns, and RADId through RecordId continue at 18 to 21.
            ''' </summary>
            Id = 0 'Pt1
            PtId = 1 'Pt2
            Comp
            MinFl
            MaxFl
            Mea
            Curs
            Oneway
            Icao
            Lat
            Lon
            Direction
            FIR
            Closed
            Weekend
            Number
            RADString
            CDR
            RADId
            CruiseTable
            NavId
            RecordId
        End Enum

        Public Enum AwySegmentColumns
            Id = 0
            PtId
            Comp
            MinFl
            MaxFl
            Mea
            Curs
            Oneway
            Icao
            Lat
            Lon
            Direction
            FIR
            Closed
            Weekend
            Number
            RADString
            CDR
        End Enum

        Public Enum SIDColumns
            AptId = 0
            Rwy
            Id
            Dist
        End Enum

        Public Enum SIDPointColumns
            ''' <summary>
            ''' Starts at 4 so that point columns follow the four SIDColumns (AptId 0 to Dist 3) in
            ''' the same row: Lat is 5 and NAVNumber is 9.
            ''' </summary>
            Id = 4
            Lat
            Lon
            FIR
            SIDID
            NAVNumber

        End Enum

        Public Enum STARColumns
            AptId = 0
            Rwy
            Id
            Dist
        End Enum

        Public Enum STARPointColumns
            ''' <summary>
            ''' Same layout as SIDPointColumns: it continues after the four STARColumns, with Id at
            ''' 4 and NAVNumber at 9.
            ''' </summary>
            Id = 4
            Lat
            Lon
            FIR
            STARID
            NAVNumber
        End Enum

        Public Enum UDWPColumns
            ''' <summary>
            ''' Starts at 1, so ID is 1 and Remark is 10; no member is 0.
            ''' </summary>
            ID = 1
            FIR
            Freq
            Lat
            Lon
            Var
            Type
            Name
            NotInUse
            Remark
        End Enum

        Public Enum UserAptColumns
            ID = 1
            Name
            Lat
            Lon
            Var
            Elev
            RwyL
            Iata
            Remark
        End Enum

        Public Enum ViaNotViaColumns
            From = 1
            ''' <summary>
            ''' To is a Visual Basic keyword and must be bracketed to be used as a member name.
            ''' </summary>
            [To]
            [Via]
            [NotVia]
        End Enum

        Public Enum VulcAshConcentrationType
            ''' <summary>
            ''' The level falls as the value rises, and the default value 0 is High.
            ''' </summary>
            High = 0
            Medium = 1
            Low = 2
        End Enum

        Public Enum SIDSTARAvlbColumns
            ''' <summary>
            ''' One-based positions whose names match clsSIDSTARClosure properties used in FileData
            ''' (AptId, SIDSTARId, PtId, FromToAPT).
            ''' </summary>
            Toa = 1
            AptID
            SIDSTARId
            PtId
            Open
            FromToAPT
            Rwy
            DOW
            ValidFrom
            ValidTo
            Remarks
        End Enum

        Public Enum SQLCriteriaType
            SQL = 1
            StoredProcedure
        End Enum

        Public Enum PaxInfoColumns
            Id = 0 'Table Column ID
            Type 'Type Column ID
            Text1 'Text1 Column Id
            Text2 'Text2 Column Id
            Lat
            Lon
        End Enum

        Public Enum SRSType
            SRS = 0
            RAD = 1
            NAT = 2
        End Enum

        ''' <summary>
        ''' Stored Route Types
        ''' Company = PPS/CPF
        ''' CFMU = European Routes
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum StoredRouteType
            ''' <summary>
            ''' No values are given, so they run from Company = 0 to Standard = 5, and an unset
            ''' value reads as Company.
            ''' </summary>
            Company
            AMEXSY
            Resent
            CFMU
            USRoute
            Standard
        End Enum
    End Class
End Namespace
