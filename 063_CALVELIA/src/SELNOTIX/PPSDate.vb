' Converts between Date values and a fixed-width digit string of year, month, day, hour, minute
' and second, optionally punctuated with dashes, colons and a space. Formatting pads each part to
' a fixed width, so the parser can read the parts back by position. Parsing strips the punctuation
' first, so the NumbersOnly output parses back to the same second; milliseconds are not written
' and are lost.
Namespace SELNOTIX
Public Class PPSDate

#Region " Class information "
    ' -------------------------------------------------------------------------------
    ' 
    ' Creation date : 03-08-2003
    ' 
    ' Description : Provides functions for creating and parsing PPS's date format
    ' 
    ' -------------------------------------------------------------------------------
#End Region

#Region " Enums "
    ' -------------------------------------------------------------------------------
    ' Enum type to select between diffrent date formats
    ' -------------------------------------------------------------------------------
    Public Enum DateFormat
        NumbersOnly = 0 ' Date will be returned without any formating. Ex. 20030701121000
        Formattet = 1 ' Date will be returned wiht formating. Ex. 2003-07-01 12:10:00
    End Enum
#End Region

#Region " Shared methods "
    ' -------------------------------------------------------------------------------
    ' Return's the PPS's date format of the current time 
    ' -------------------------------------------------------------------------------
    Public Shared Function PPSDateFromDate(Optional ByVal DFormat As DateFormat = DateFormat.NumbersOnly) As String
        ' Uses local time from Date.Now, not UTC.
        Return PPSDateFromDate(Date.Now, DFormat)
    End Function

    ' -------------------------------------------------------------------------------
    ' Convert Datetype to PPS's date format
    ' -------------------------------------------------------------------------------
    Public Shared Function PPSDateFromDate(ByVal DDate As Date, Optional ByVal DFormat As DateFormat = DateFormat.NumbersOnly) As String
        Dim ReturnString As String = String.Empty
        ' A DFormat value outside the two members matches no case and returns an empty string.
        Select Case DFormat
            Case DateFormat.NumbersOnly
                ' HH is 24-hour, so 9 p.m. gives 21. Every part is zero-padded, so a four-digit
                ' year always yields 14 characters.
                ReturnString = Format(DDate, "yyyyMMddHHmmss")
            Case DateFormat.Formattet
                ReturnString = Format(DDate, "yyyy-MM-dd HH:mm:ss")
        End Select
        Return ReturnString
    End Function

    ' -------------------------------------------------------------------------------
    ' Convert PPS's date to Datetype
    ' -------------------------------------------------------------------------------
    Public Shared Function DateFromPPSDate(ByVal PPSDate As String) As Date
        ' Removing the punctuation reduces both output forms to the same digit string before the
        ' positional reads.
        PPSDate = Replace(PPSDate, "-", "")
        PPSDate = Replace(PPSDate, ":", "")
        PPSDate = Replace(PPSDate, " ", "")
        Dim y As Int16 = 0
        Dim mo As Int16
        Dim d As Int16
        Dim h As Int16
        Dim m As Int16
        Dim s As Int16
        Dim ms As Int16
        Try
            ' Each part is read by position: 1-4 year, 5-6 month, 7-8 day, and so on. Mid past the
            ' end returns an empty string, and Val of that is 0, so a short input gives zeros here
            ' rather than an error.
            y = Val(Mid(PPSDate, 1, 4))
        Catch
        End Try
        Try
            mo = Val(Mid(PPSDate, 5, 2))
        Catch
        End Try
        Try
            d = Val(Mid(PPSDate, 7, 2))
        Catch
        End Try
        Try
            h = Val(Mid(PPSDate, 9, 2))
        Catch
        End Try
        Try
            m = Val(Mid(PPSDate, 11, 2))
        Catch
        End Try
        Try
            s = Val(Mid(PPSDate, 13, 2))
        Catch
        End Try
        Try
            ' Positions 15-16 are beyond the 14 digits PPSDateFromDate writes, so ms is normally
            ' 0. Any two digits found there are taken as milliseconds, not hundredths.
            ms = Val(Mid(PPSDate, 15, 2))
        Catch
        End Try

        ' The Date constructor rejects out-of-range parts. An empty input gives year 0, and a
        ' truncated one gives month or day 0, so either throws ArgumentOutOfRangeException here.
        Return New Date(y, mo, d, h, m, s, ms)
    End Function
#End Region

End Class
End Namespace
