' Reads flight-plan text, either from a file on disk or from a string, and fills a new FLTFile
' with what it finds. LoadFLTFile checks the path, reads the whole file, and passes the text to
' GetFLTFileFromString, which walks it one line at a time. For each line, END markers are checked
' first, then the open section's handler gets the line, and then, only when no block is open, the
' line is tested against START markers and after that against a long list of KEY;value prefixes.
' Section state lives in local Boolean flags plus the shared IsInProgressLoop, so this END, body,
' START, key order matters. Two private helpers remove the key text and return either the trimmed
' value or a parsed Boolean.
Imports System.IO
Imports SelnoTix.Utility.ASErrorHandling

''' <summary>
''' Turns FLT text into an FLTFile. The class keeps no state between calls, and every parse starts
''' from a fresh FLTFile.
''' </summary>
Public Class FLTFileReader

    ''' <summary>
    ''' Loads a flight-plan file from disk and parses it. A null or empty path, or a path for which
    ''' File.Exists is False, throws ASFLTFileFoundationException. If reading fails after the
    ''' existence check, the content stays empty and the method returns Nothing instead of throwing.
    ''' </summary>
    Public Function LoadFLTFile(path As String) As FLTFile

        ' Starts empty, so if the Catch below swallows a read failure there is nothing to parse,
        ' and GetFLTFileFromString then returns Nothing instead of a partly filled object.
        Dim FLTFileConent As String = ""

        ' An empty path is reported the same way as Nothing, with an ArgumentNullException as the
        ' inner exception.
        If String.IsNullOrEmpty(path) Then
            ' The message text comes from the project's resources, and the severity is Error. The
            ' path is checked before any disk access, so a missing path never causes I/O.
            Throw New ASFLTFileFoundationException(My.Resources.Resources.LOADFLTFILE_PATH_MISSING, New ArgumentNullException("path"), Global.SelnoTix.Utility.ASErrorHandling.SeverityLevel.Error)
        End If

        ' File.Exists also returns False for a directory, or when the caller cannot see the file,
        ' so those cases report as not found.
        If File.Exists(path) Then

            ' The bare Catch takes every exception from the read, such as access being denied, the
            ' file being locked, or the file disappearing after the existence check. It leaves the
            ' content empty, so the caller gets Nothing and no error detail.
            Try
                ' The whole file is read into one string. ReadAllText detects the encoding from a
                ' byte-order mark and otherwise reads UTF-8.
                FLTFileConent = File.ReadAllText(path)
            Catch

            End Try

        Else
            ' The outer message and the inner FileNotFoundException are built from the same
            ' resource format string with the path as its argument, so both messages carry the
            ' path.
            Throw New ASFLTFileFoundationException(String.Format(My.Resources.Resources.LOADFLTFILE_FILE_NOT_FOUND, path), New FileNotFoundException(String.Format(My.Resources.Resources.LOADFLTFILE_FILE_NOT_FOUND, path)), Global.SelnoTix.Utility.ASErrorHandling.SeverityLevel.Error)
        End If

        ' An empty file also ends up here with empty content, so the caller gets Nothing.
        Return Me.GetFLTFileFromString(FLTFileConent)

    End Function

    ''' <summary>
    ''' Parses FLT text line by line into a new FLTFile. It returns Nothing for null or empty text,
    ''' and otherwise always returns an object, even when no line matched. Scalar keys overwrite on
    ''' repeat, while section bodies accumulate.
    ''' </summary>
    Public Function GetFLTFileFromString(FLTContent As String) As FLTFile

        ' Nothing and an empty string are treated the same. Text made only of spaces or line
        ' breaks passes this check and produces an FLTFile that holds just the defaults set below.
        If String.IsNullOrEmpty(FLTContent) Then
            Return Nothing
        End If

        ' StringReader.ReadLine splits on a carriage return, a line feed, or the two together, and
        ' drops the break. Text with Windows or Unix line endings therefore gives the same lines.
        Dim SReader As New IO.StringReader(FLTContent)
        ' Only this first line is upper-cased. Every later line is read as it is at 1820, so a key
        ' on a later line matches only if it is already in the case the check uses, unless the
        ' check goes through ToUpper. The content is non-empty here, so this first ReadLine
        ' returns a string and never Nothing.
        Dim LINE As String = SReader.ReadLine.ToUpperInvariant

        ' Any field that no key sets keeps whatever value FLTFile gives it on construction, except
        ' for the two defaults assigned just below.
        Dim FLTFileReturn As New FLTFile
        ' True while any START/END block is open. It turns off START detection and key parsing, so
        ' body lines are not read as settings.
        Dim IsInProgressLoop As Boolean

        ' Each section flag selects which handler receives the body lines between its START and
        ' END markers.
        Dim IsinPassthroughData As Boolean
        ' Boolean locals in VB start as False, so no section is open before the first START marker
        ' is read.
        Dim IsInETOPS As Boolean
        ' The circles markers differ from the plain ETOPS markers only by the CIRCLES suffix.
        ' Because the semicolon has to follow the name directly, STARTETOPS; and ENDETOPS; never
        ' match a circles marker line.
        Dim IsInETOPSCircles As Boolean
        Dim IsInStandardAlternates As Boolean
        ' STANDARDALTERNATE and STANDARDALTERNATEATCROUTES are separate blocks with separate
        ' handlers. The semicolon right after each name keeps the shorter marker from matching the
        ' longer one.
        Dim IsInStandardAlternatesAtcRoute As Boolean
        Dim IsInAdequateAirports As Boolean
        ' DRIFTDOWNAIRPORTS lines go to an Add method, while the DRIFTDOWN block tracked by
        ' IsInDriftdown gathers raw text. The trailing semicolon keeps their markers apart.
        Dim IsInDriftdownAirports As Boolean
        Dim IsInNextLeg As Boolean
        ' IsInTLR and IsInDriftdown collect text into a single string field rather than calling an
        ' Add method.
        Dim IsInTLR As Boolean
        Dim IsInDriftdown As Boolean
        ' Set by STARTSEOPSAPTS; and STARTSEOPSSEQ; respectively, and cleared by the matching END
        ' markers.
        Dim IsInSingleEngineGoodAirports As Boolean
        Dim IsInSingleEngineSequence As Boolean

        ' These defaults are set before the loop, so a LOADTYPE; line replaces LoadType. No key in
        ' this reader sets TotalLuggageUnit.
        FLTFileReturn.LoadType = "1"
        FLTFileReturn.TotalLuggageUnit = "POUND"

        '############################################

        While LINE IsNot Nothing

            ' End markers are tested before the section bodies, so an END line clears its flag
            ' first and is never passed to an Add method or appended to Driftdown or RWATLR. With
            ' IsInProgressLoop cleared, the END line then matches no START or key check and is
            ' skipped.
            If LINE.StartsWith("ENDPASSTHROUGHDATA;") Then
                IsinPassthroughData = False
                IsInProgressLoop = False
            End If

            ' The circles END marker does not match here, because ENDETOPS; needs its semicolon
            ' right after ETOPS. Closing a circles block therefore leaves IsInETOPS as it was.
            If LINE.StartsWith("ENDETOPS;") Then
                IsInETOPS = False
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDETOPSCIRCLES;") Then
                IsInETOPSCircles = False
                IsInProgressLoop = False
            End If

            ' ENDSTANDARDALTERNATEATCROUTES; does not start with ENDSTANDARDALTERNATE;, so each
            ' END clears only its own section flag.
            If LINE.StartsWith("ENDSTANDARDALTERNATE;") Then
                IsInStandardAlternates = False
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDSTANDARDALTERNATEATCROUTES;") Then
                IsInStandardAlternatesAtcRoute = False
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDADEQUATE;") Then
                IsInAdequateAirports = False
                IsInProgressLoop = False
            End If

            ' ENDDRIFTDOWNAIRPORTS; and ENDDRIFTDOWN; are told apart the same way, by the
            ' character that follows DRIFTDOWN.
            If LINE.StartsWith("ENDDRIFTDOWNAIRPORTS;") Then
                IsInDriftdownAirports = False
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDNEXTLEG;") Then
                IsInNextLeg = False
                IsInProgressLoop = False
            End If

            ' Closes the block whose lines build RWATLR. Body lines after this END are no longer
            ' appended.
            If LINE.StartsWith("ENDTLR;") Then
                IsInTLR = False
                IsInProgressLoop = False
            End If

            ' Ends the Driftdown text block. Everything gathered so far stays in the Driftdown
            ' field.
            If LINE.StartsWith("ENDDRIFTDOWN;") Then
                IsInDriftdown = False
                IsInProgressLoop = False
            End If

            'Delimiters

            If LINE.StartsWith("ENDDEPARTUREDATA;") Then
                ' IsInProgressLoop is one shared flag, and any END marker clears it, even one that
                ' does not belong to the open section. Key parsing then resumes while that
                ' section's own flag can still be set, so sections must not be nested or
                ' interleaved.
                IsInProgressLoop = False
            End If

            ' Like the departure-data marker above, this one has no section flag of its own. It
            ' only brings back START and key parsing after a block whose lines were skipped.
            If LINE.StartsWith("ENDARRIVALDATA;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDAPPROACHDATA;") Then
                IsInProgressLoop = False
            End If

            ' These delimiter-only blocks have no flag of their own, so the END marker that closes
            ' them makes no difference. Any END check here clears IsInProgressLoop and resumes key
            ' parsing.
            If LINE.StartsWith("ENDDEPARTUREDATAALT1;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDARRIVALDATAALT1;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDAPPROACHDATAALT1;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDDEPARTUREDATAALT2;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDARRIVALDATAALT2;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDAPPROACHDATAALT2;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDDEPARTUREDATATOALT;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDARRIVALDATATOALT;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDAPPROACHDATATOALT;") Then
                IsInProgressLoop = False
            End If

            ' Lines inside MELREMARKS and MELITEMNUMBERS blocks are skipped like the other
            ' delimiter-only blocks, and this reader does not store them.
            If LINE.StartsWith("ENDMELREMARKS;") Then
                IsInProgressLoop = False
            End If

            If LINE.StartsWith("ENDMELITEMNUMBERS;") Then
                IsInProgressLoop = False
            End If

            ' APTDATA blocks are skipped the same way, and none of their lines reach a field.
            If LINE.StartsWith("ENDAPTDATA;") Then
                IsInProgressLoop = False
            End If

            ' Clears the flag that routes lines to AddSingleEngineAirport.
            If LINE.StartsWith("ENDSEOPSAPTS;") Then
                IsInSingleEngineGoodAirports = False
                IsInProgressLoop = False
            End If

            ' Clears the flag that routes lines to AddSingleEngineSequence.
            If LINE.StartsWith("ENDSEOPSSEQ;") Then
                IsInSingleEngineSequence = False
                IsInProgressLoop = False
            End If
            '##########################################################################################################

            If IsinPassthroughData Then
                ' If the section's Add throws on a line, the section ends: both flags drop and key
                ' parsing resumes. That same line then falls through to the START and key checks
                ' below, and so do all later body lines until a new START marker.
                Try
                    ' Passthrough lines are stored one at a time as read, without upper-casing.
                    FLTFileReturn.AddPassThroughData(LINE)
                Catch ex As Exception
                    IsinPassthroughData = False
                    IsInProgressLoop = False
                End Try

            End If

            ' ETOPS body lines are passed one at a time to AddETOPSAirport. That method decides
            ' what a line means, and only an exception from it ends the block early.
            If IsInETOPS Then

                Try
                    FLTFileReturn.AddETOPSAirport(LINE)
                Catch ex As Exception
                    IsInETOPS = False
                    IsInProgressLoop = False
                End Try
            End If

            ' Circle lines go to AddETOPSCircle. As in the other sections, an exception closes the
            ' block, and later body lines are then read as keys.
            If IsInETOPSCircles Then

                Try
                    FLTFileReturn.AddETOPSCircle(LINE)
                Catch ex As Exception
                    IsInETOPSCircles = False
                    IsInProgressLoop = False
                End Try
            End If

            ' Each standard-alternate body line is handed over as read, in its original letter
            ' case.
            If IsInStandardAlternates Then

                Try
                    FLTFileReturn.AddStandardAlternateAirport(LINE)
                Catch ex As Exception
                    IsInStandardAlternates = False
                    IsInProgressLoop = False
                End Try
            End If

            ' ATC route lines for standard alternates get their own handler, separate from the
            ' airport lines above.
            If IsInStandardAlternatesAtcRoute Then

                Try
                    FLTFileReturn.AddStandardAlternateATCRoute(LINE)
                Catch ex As Exception
                    IsInStandardAlternatesAtcRoute = False
                    IsInProgressLoop = False
                End Try
            End If

            ' Adequate-airport lines are added one per line in file order.
            If IsInAdequateAirports Then

                Try
                    FLTFileReturn.AddAdequateAirport(LINE)
                Catch ex As Exception
                    IsInAdequateAirports = False
                    IsInProgressLoop = False
                End Try
            End If

            ' Driftdown airport lines go to an Add method, unlike the Driftdown text block below,
            ' which keeps raw text.
            If IsInDriftdownAirports Then
                Try
                    FLTFileReturn.AddDriftdownAirport(LINE)
                Catch ex As Exception
                    IsInDriftdownAirports = False
                    IsInProgressLoop = False
                End Try
            End If

            If IsInDriftdown Then
                Try
                    ' The block is kept as one string, with lines joined by vbNewLine. For
                    ' example, body lines "A" then "B" give "A" & vbNewLine & "B". While the field
                    ' is still empty, a blank body line leaves it empty, so the next line starts
                    ' it without a leading break.
                    If String.IsNullOrEmpty(FLTFileReturn.Driftdown) Then
                        FLTFileReturn.Driftdown = LINE
                    Else
                        ' Every later line, blank ones included, adds a break first. For example,
                        ' the lines "A", a blank line and "B" give "A", two breaks, then "B".
                        FLTFileReturn.Driftdown += vbNewLine + LINE
                    End If
                Catch ex As Exception
                    IsInDriftdown = False
                    IsInProgressLoop = False
                End Try
            End If

            ' Next-leg lines are passed to AddFLTNextLeg. An exception from it ends the block like
            ' the other sections.
            If IsInNextLeg Then

                Try
                    FLTFileReturn.AddFLTNextLeg(LINE)
                Catch ex As Exception
                    IsInNextLeg = False
                    IsInProgressLoop = False
                End Try
            End If

            If IsInTLR Then
                Try
                    ' RWATLR is built the same way as Driftdown: lines are joined by vbNewLine,
                    ' and blank lines are dropped while the field is still empty.
                    If String.IsNullOrEmpty(FLTFileReturn.RWATLR) Then
                        FLTFileReturn.RWATLR = LINE
                    Else
                        ' Once RWATLR holds text, blank lines are kept as extra breaks, just as
                        ' with Driftdown.
                        FLTFileReturn.RWATLR += vbNewLine + LINE
                    End If
                Catch ex As Exception
                    IsInTLR = False
                    IsInProgressLoop = False
                End Try
            End If


            ' Single-engine airport lines go to AddSingleEngineAirport while the SEOPSAPTS block
            ' is open.
            If IsInSingleEngineGoodAirports Then
                Try
                    FLTFileReturn.AddSingleEngineAirport(LINE)
                Catch ex As Exception
                    IsInSingleEngineGoodAirports = False
                    IsInProgressLoop = False
                End Try
            End If

            ' Lines in the SEOPSSEQ block go to AddSingleEngineSequence one at a time.
            If IsInSingleEngineSequence Then
                Try
                    FLTFileReturn.AddSingleEngineSequence(LINE)
                Catch ex As Exception
                    IsInSingleEngineSequence = False
                    IsInProgressLoop = False
                End Try
            End If

            '############################################################################################################
            If Not IsInProgressLoop Then

                ' START markers are honoured only outside an open block. A START line inside a
                ' section is therefore handed to that section's Add like any other body line. Each
                ' match jumps to endwhile so the marker line is not also parsed as a key.
                If LINE.StartsWith("STARTETOPS;") Then
                    IsInETOPS = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' Testing this after STARTETOPS; causes no clash, because STARTETOPS; needs a
                ' semicolon right after ETOPS and so does not match a circles line.
                If LINE.StartsWith("STARTETOPSCIRCLES;") Then
                    IsInETOPSCircles = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' Passthrough lines after this marker are stored through AddPassThroughData until
                ' ENDPASSTHROUGHDATA; appears.
                If LINE.StartsWith("STARTPASSTHROUGHDATA;") Then
                    IsinPassthroughData = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTSTANDARDALTERNATE;") Then
                    IsInStandardAlternates = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' This check is not shadowed by STARTSTANDARDALTERNATE; above, since that marker
                ' needs its semicolon where this one continues with ATCROUTES.
                If LINE.StartsWith("STARTSTANDARDALTERNATEATCROUTES;") Then
                    IsInStandardAlternatesAtcRoute = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTADEQUATE;") Then
                    IsInAdequateAirports = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' STARTDRIFTDOWNAIRPORTS; and STARTDRIFTDOWN; open different sections. The first
                ' sends lines to an Add method, and the second builds a text field.
                If LINE.StartsWith("STARTDRIFTDOWNAIRPORTS;") Then
                    IsInDriftdownAirports = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTNEXTLEG;") Then
                    IsInNextLeg = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' Opens the block whose lines are joined into RWATLR.
                If LINE.StartsWith("STARTTLR;") Then
                    IsInTLR = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTDRIFTDOWN;") Then
                    IsInDriftdown = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                'Check for delimiters //

                If LINE.StartsWith("STARTDEPARTUREDATA;") Then
                    ' These blocks only set IsInProgressLoop and have no handler. Lines between
                    ' such a START and its END reach no Add method and no key check, so their
                    ' contents are dropped.
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' Arrival and approach blocks, with their ALT1, ALT2 and TOALT variants below, are
                ' skipped wholesale in the same way as departure data.
                If LINE.StartsWith("STARTARRIVALDATA;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTAPPROACHDATA;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTDEPARTUREDATAALT1;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTARRIVALDATAALT1;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTAPPROACHDATAALT1;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTDEPARTUREDATAALT2;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTARRIVALDATAALT2;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTAPPROACHDATAALT2;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTDEPARTUREDATATOALT;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTARRIVALDATATOALT;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTAPPROACHDATATOALT;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTMELREMARKS;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTMELITEMNUMBERS;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' An APTDATA block hides its lines from key parsing until any END marker appears.
                If LINE.StartsWith("STARTAPTDATA;") Then
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                ' Unlike the delimiter-only blocks above, this START also sets a section flag, so
                ' its body lines are stored.
                If LINE.StartsWith("STARTSEOPSAPTS;") Then
                    IsInSingleEngineGoodAirports = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARTSEOPSSEQ;") Then
                    IsInSingleEngineSequence = True
                    IsInProgressLoop = True
                    GoTo endwhile
                End If
            End If

            ' Key lines have the form KEY;value. Each check jumps to endwhile on its first match,
            ' so a line sets at most one field, and where two keys share a beginning the earlier
            ' check wins. A key that appears again later overwrites the earlier value, so its last
            ' occurrence counts. A line matching no key is ignored.
            If Not IsInProgressLoop Then

                If LINE.StartsWith("TDCFORCE;") Then
                    ' A value that is not True or False text reads as False, so a malformed flag
                    ' comes out as off.
                    FLTFileReturn.ForceTOCTOD = GetBooleanValueFromFLTLine("TDCFORCE;", LINE)
                    GoTo endwhile
                End If

                ' The version text is stored as written. This reader does not compare it or change
                ' how later lines are parsed.
                If LINE.StartsWith("PPSFLTVER;") Then
                    FLTFileReturn.FLTVersion = GetValueFromFLTLine("PPSFLTVER;", LINE)
                    GoTo endwhile
                End If

                ' Matched without the semicolon, so any line that begins with these letters is
                ' taken here.
                If LINE.StartsWith("CBUSER") Then
                    ' Replace removes only the exact text CBUSER;. "CBUSER;abc" gives "abc", but a
                    ' line such as "CBUSERX;abc" comes back whole as "CBUSERX;abc".
                    FLTFileReturn.AccountName = GetValueFromFLTLine("CBUSER;", LINE)
                    GoTo endwhile
                End If

                ' Any line starting with STATUS; sets Status. STA; does not take it, because the
                ' fourth character there is T and not a semicolon.
                If LINE.StartsWith("STATUS;") Then
                    FLTFileReturn.Status = GetValueFromFLTLine("STATUS;", LINE)
                    GoTo endwhile
                End If


                ' DOF is stored as the trimmed text after the key. This reader does no date
                ' parsing of its own.
                If LINE.StartsWith("DOF;") Then
                    FLTFileReturn.DOF = GetValueFromFLTLine("DOF;", LINE)
                    GoTo endwhile
                End If

                ' DEP; does not catch DEST; or DEPRWY; lines, because each of those has a letter
                ' where DEP; has its semicolon.
                If LINE.StartsWith("DEP;") Then
                    FLTFileReturn.ADEP = GetValueFromFLTLine("DEP;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEST;") Then
                    FLTFileReturn.DEST = GetValueFromFLTLine("DEST;", LINE)
                    GoTo endwhile
                End If

                ' This key and the seven that follow each carry one airport's daylight-saving or
                ' time-zone value. The reader applies no conversion of its own, so the text is
                ' stored as given.
                If LINE.StartsWith("ADEPDAYLIGHTSAVINGSINSEC;") Then
                    FLTFileReturn.ADEPDaylightSavingInSec = GetValueFromFLTLine("ADEPDAYLIGHTSAVINGSINSEC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DESTDAYLIGHTSAVINGSINSEC;") Then
                    FLTFileReturn.DESTDaylightSavingInSec = GetValueFromFLTLine("DESTDAYLIGHTSAVINGSINSEC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT1DAYLIGHTSAVINGSINSEC;") Then
                    FLTFileReturn.ALT1DaylightSavingInSec = GetValueFromFLTLine("ALT1DAYLIGHTSAVINGSINSEC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2DAYLIGHTSAVINGSINSEC;") Then
                    FLTFileReturn.ALT2DaylightSavingInSec = GetValueFromFLTLine("ALT2DAYLIGHTSAVINGSINSEC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ADEPTIMEZONEOFFSETINSEC;") Then
                    FLTFileReturn.ADEPTimeZoneOffsetInSec = GetValueFromFLTLine("ADEPTIMEZONEOFFSETINSEC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DESTTIMEZONEOFFSETINSEC;") Then
                    FLTFileReturn.DESTTimeZoneOffsetInSec = GetValueFromFLTLine("DESTTIMEZONEOFFSETINSEC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT1TIMEZONEOFFSETINSEC;") Then
                    FLTFileReturn.ALT1TimeZoneOffsetInSec = GetValueFromFLTLine("ALT1TIMEZONEOFFSETINSEC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2TIMEZONEOFFSETINSEC;") Then
                    FLTFileReturn.ALT2TimeZoneOffsetInSec = GetValueFromFLTLine("ALT2TIMEZONEOFFSETINSEC;", LINE)
                    GoTo endwhile
                End If

                ' The first alternate's key is ALT;. "ALT2;X" does not start with "ALT;", so the
                ' ALT2; check below still gets those lines.
                If LINE.StartsWith("ALT;") Then
                    FLTFileReturn.ALT1 = GetValueFromFLTLine("ALT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2;") Then
                    FLTFileReturn.ALT2 = GetValueFromFLTLine("ALT2;", LINE)
                    GoTo endwhile
                End If

                'FLT File seems to have some conflicting data for TO-ALT. Read both values assuming the one that is not empty is our TO-ALT value

                If LINE.StartsWith("TOALT;") Then
                    ' Only a non-empty value is stored. Whichever of TOALT; and TAKEOFFALTERNATE;
                    ' carries a value and comes last sets TakeOffAlternate, and an empty one never
                    ' clears it.
                    Dim ToAlt As String = GetValueFromFLTLine("TOALT;", LINE)

                    If Not String.IsNullOrEmpty(ToAlt) Then
                        FLTFileReturn.TakeOffAlternate = ToAlt
                    End If
                    GoTo endwhile
                End If

                If LINE.StartsWith("TAKEOFFALTERNATE;") Then
                    ' Follows the same rule as TOALT; above: an empty value is skipped, so it
                    ' cannot clear a value that is already set.
                    Dim ToAlternate As String = GetValueFromFLTLine("TAKEOFFALTERNATE;", LINE)

                    If Not String.IsNullOrEmpty(ToAlternate) Then
                        FLTFileReturn.TakeOffAlternate = ToAlternate
                    End If
                    GoTo endwhile
                End If

                ' Parsed through the Boolean helper, so "True" in any letter case gives True, and
                ' anything else gives False.
                If LINE.StartsWith("ISRCINFLIGHT;") Then
                    FLTFileReturn.IsReclearenceFlight = GetBooleanValueFromFLTLine("ISRCINFLIGHT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("RIFDP;") Then
                    FLTFileReturn.RIFDP = GetValueFromFLTLine("RIFDP;", LINE)
                    GoTo endwhile
                End If

                'Route Specific Data Marked before And After Optimization

                If LINE.StartsWith("ROUTESOURCE;") Then
                    FLTFileReturn.RouteSource = GetValueFromFLTLine("ROUTESOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ROUTEID;") Then
                    FLTFileReturn.RouteId = GetValueFromFLTLine("ROUTEID;", LINE)
                    GoTo endwhile
                End If

                ' Matched exactly as spelled here. A line beginning ROUTENAME; matches no check
                ' and is ignored.
                If LINE.StartsWith("RUTENAME;") Then
                    FLTFileReturn.RouteName = GetValueFromFLTLine("RUTENAME;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ROUTEREMARK;") Then
                    FLTFileReturn.RouteRemark = GetValueFromFLTLine("ROUTEREMARK;", LINE)
                    GoTo endwhile
                End If

                ' The ALT1 and ALT2 route keys repeat the main set with a prefix. Each one differs
                ' from the unprefixed keys in its first letters, so their order does not matter.
                If LINE.StartsWith("ALT1ROUTESOURCE;") Then
                    FLTFileReturn.Alt1RouteSource = GetValueFromFLTLine("ALT1ROUTESOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT1ROUTEID;") Then
                    FLTFileReturn.Alt1RouteId = GetValueFromFLTLine("ALT1ROUTEID;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT1ROUTENAME;") Then
                    FLTFileReturn.Alt1RouteName = GetValueFromFLTLine("ALT1ROUTENAME;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT1ROUTEREMARK;") Then
                    FLTFileReturn.Alt1RouteRemark = GetValueFromFLTLine("ALT1ROUTEREMARK;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2ROUTESOURCE;") Then
                    FLTFileReturn.Alt2RouteSource = GetValueFromFLTLine("ALT2ROUTESOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2ROUTEID;") Then
                    FLTFileReturn.Alt2RouteId = GetValueFromFLTLine("ALT2ROUTEID;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2ROUTENAME;") Then
                    FLTFileReturn.Alt2RouteName = GetValueFromFLTLine("ALT2ROUTENAME;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2ROUTEREMARK;") Then
                    FLTFileReturn.Alt2RouteRemark = GetValueFromFLTLine("ALT2ROUTEREMARK;", LINE)
                    GoTo endwhile
                End If

                ' Stored as text. No time parsing happens in this reader.
                If LINE.StartsWith("LASTOPTIMIZEDROUTETIME;") Then
                    FLTFileReturn.LastOptimizedRouteTime = GetValueFromFLTLine("LASTOPTIMIZEDROUTETIME;", LINE)
                    GoTo endwhile
                End If

                ' ATC; does not take ATCA1;, ATCA2;, ATCATO;, ATCCALLSIGN; or the other
                ' ATC-prefixed keys, because each has a letter where ATC; has its semicolon.
                If LINE.StartsWith("ATC;") Then
                    FLTFileReturn.ATCRoute = GetValueFromFLTLine("ATC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ATCA1;") Then
                    FLTFileReturn.ATCA1 = GetValueFromFLTLine("ATCA1;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ATCA2;") Then
                    FLTFileReturn.ATCA2 = GetValueFromFLTLine("ATCA2;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ATCATO;") Then
                    FLTFileReturn.ATCDALT = GetValueFromFLTLine("ATCATO;", LINE)
                    GoTo endwhile
                End If
                ' ACFTCONFIG; lines do not match ACFT;, so they reach the AircraftConfiguration
                ' check further down.
                If LINE.StartsWith("ACFT;") Then
                    FLTFileReturn.AircraftId = GetValueFromFLTLine("ACFT;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("CMD;") Then
                    FLTFileReturn.Captain = GetValueFromFLTLine("CMD;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("COP;") Then
                    FLTFileReturn.CoPilot = GetValueFromFLTLine("COP;", LINE)
                    GoTo endwhile
                End If
                ' "ACM2;X" does not start with "ACM;", so the second crew member's line falls
                ' through to the next check.
                If LINE.StartsWith("ACM;") Then
                    FLTFileReturn.AdditionalCrewMember1 = GetValueFromFLTLine("ACM;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ACM2;") Then
                    FLTFileReturn.AdditionalCrewMember2 = GetValueFromFLTLine("ACM2;", LINE)
                    GoTo endwhile
                End If
                ' CA1; to CA5; each fill a separate field, and a repeated key overwrites its own
                ' slot only.
                If LINE.StartsWith("CA1;") Then
                    FLTFileReturn.CabinAttendant1 = GetValueFromFLTLine("CA1;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("CA2;") Then
                    FLTFileReturn.CabinAttendant2 = GetValueFromFLTLine("CA2;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("CA3;") Then
                    FLTFileReturn.CabinAttendant3 = GetValueFromFLTLine("CA3;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("CA4;") Then
                    FLTFileReturn.CabinAttendant4 = GetValueFromFLTLine("CA4;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("CA5;") Then
                    FLTFileReturn.CabinAttendant5 = GetValueFromFLTLine("CA5;", LINE)
                    GoTo endwhile
                End If

                ' FLT; is checked before FL;, but neither can take the other's lines, since the
                ' third character is T in one and a semicolon in the other.
                If LINE.StartsWith("FLT;") Then
                    FLTFileReturn.Ident = GetValueFromFLTLine("FLT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("COMFLIGHTNO;") Then
                    FLTFileReturn.CommercialFlightNumber = GetValueFromFLTLine("COMFLIGHTNO;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ATCCALLSIGN;") Then
                    FLTFileReturn.ATCId = GetValueFromFLTLine("ATCCALLSIGN;", LINE)
                    GoTo endwhile
                End If

                ' STA; does not catch STAR;, STARSOURCE;, STATUS; or STAYTIME; lines, since the
                ' character after STA must be a semicolon.
                If LINE.StartsWith("STD;") Then
                    FLTFileReturn.STD = GetValueFromFLTLine("STD;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("STA;") Then
                    FLTFileReturn.ScheduledTimeOfArrival = GetValueFromFLTLine("STA;", LINE)
                    GoTo endwhile
                End If

                ' PAX; comes before PAXM;, PAXF;, PAXC; and PAXI;. That is safe because each of
                ' those has a letter where PAX; has its semicolon.
                If LINE.StartsWith("PAX;") Then
                    FLTFileReturn.TotalPAX = GetValueFromFLTLine("PAX;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("TOTALPAXWEIGHT;") Then
                    FLTFileReturn.TotalPAXWeight = GetValueFromFLTLine("TOTALPAXWEIGHT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PAXM;") Then
                    FLTFileReturn.NumberOfMales = GetValueFromFLTLine("PAXM;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PAXF;") Then
                    FLTFileReturn.NumberOfFemales = GetValueFromFLTLine("PAXF;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PAXC;") Then
                    FLTFileReturn.NumberOfChildren = GetValueFromFLTLine("PAXC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PAXI;") Then
                    FLTFileReturn.NumberOfInfants = GetValueFromFLTLine("PAXI;", LINE)
                    GoTo endwhile
                End If

                ' FUEL; does not match FUELPOLICYCODE;, FUELPRICE; or FUELCHECKATLEASTEVERY;
                ' lines, because the semicolon must follow FUEL directly.
                If LINE.StartsWith("FUEL;") Then
                    FLTFileReturn.ActualFuel = GetValueFromFLTLine("FUEL;", LINE)
                    GoTo endwhile
                End If
                ' For example, "FL; 350 " gives "350" after the key is removed and the text is
                ' trimmed.
                If LINE.StartsWith("FL;") Then
                    FLTFileReturn.FL = GetValueFromFLTLine("FL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FLA1;") Then
                    FLTFileReturn.FLA1 = GetValueFromFLTLine("FLA1;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FLA2;") Then
                    FLTFileReturn.FLA2 = GetValueFromFLTLine("FLA2;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FLATO;") Then
                    FLTFileReturn.FLDALT = GetValueFromFLTLine("FLATO;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ROUTEFMSID;") Then
                    'Intentional Noop here
                    GoTo endwhile
                End If

                ' The FMSUPLOAD; value is stored in the FMS field as text.
                If LINE.StartsWith("FMSUPLOAD;") Then
                    FLTFileReturn.FMS = GetValueFromFLTLine("FMSUPLOAD;", LINE)
                    GoTo endwhile
                End If

                ' EROPSALT; lines set EtopsAlternates. The EROPS; key further down needs its
                ' semicolon right after EROPS, so it does not take these lines.
                If LINE.StartsWith("EROPSALT;") Then
                    FLTFileReturn.EtopsAlternates = GetValueFromFLTLine("EROPSALT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ETOPSMIN;") Then
                    FLTFileReturn.EtopsMinutes = GetValueFromFLTLine("ETOPSMIN;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ETOPSMILES;") Then
                    FLTFileReturn.EtopsMiles = GetValueFromFLTLine("ETOPSMILES;", LINE)
                    GoTo endwhile
                End If

                ' AUTOMAN; is read as plain text, not through the Boolean helper.
                If LINE.StartsWith("AUTOMAN;") Then
                    FLTFileReturn.AutoManual = GetValueFromFLTLine("AUTOMAN;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("UNIQUEID;") Then
                    FLTFileReturn.UniqueId = GetValueFromFLTLine("UNIQUEID;", LINE)
                    GoTo endwhile
                End If

                ' ToUpper here makes these keys match in any letter case, unlike the plain
                ' StartsWith checks around them, which need the text already upper case.
                If LINE.ToUpper.StartsWith("GUFI;") Then
                    ' The value is still cut with the upper-case prefix, and Replace is
                    ' case-sensitive. "GUFI;abc" gives "abc", but "gufi;abc" is stored whole as
                    ' "gufi;abc".
                    FLTFileReturn.Gufi = GetValueFromFLTLine("GUFI;", LINE)
                    GoTo endwhile
                End If

                If LINE.ToUpper.StartsWith("NEXTLEGPOLICY;") Then
                    FLTFileReturn.NextLegFuelPolicy = GetValueFromFLTLine("NEXTLEGPOLICY;", LINE)
                    GoTo endwhile
                End If

                If LINE.ToUpper.StartsWith("COMPANYFUEL;") Then
                    FLTFileReturn.CompanyFuel = GetValueFromFLTLine("COMPANYFUEL;", LINE)
                    GoTo endwhile
                End If

                ' FUELPOLICYCODE; and FUELPOLICYVALUE; are kept apart by the letter that follows
                ' FUELPOLICY, so their order does not matter.
                If LINE.StartsWith("FUELPOLICYCODE;") Then
                    FLTFileReturn.FuelPolicyCode = GetValueFromFLTLine("FUELPOLICYCODE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FUELPOLICYVALUE;") Then
                    FLTFileReturn.FuelPolicyValue = GetValueFromFLTLine("FUELPOLICYVALUE;", LINE)
                    GoTo endwhile
                End If

                ' NEXTLEGMINREQFUEL; and NEXTLEGACTFUEL; also match in any case through ToUpper,
                ' with the same value rule as GUFI; for lower-case lines.
                If LINE.ToUpper.StartsWith("NEXTLEGMINREQFUEL;") Then
                    FLTFileReturn.NextLegMinReqFuel = GetValueFromFLTLine("NEXTLEGMINREQFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.ToUpper.StartsWith("NEXTLEGACTFUEL;") Then
                    FLTFileReturn.NextLegActFuel = GetValueFromFLTLine("NEXTLEGACTFUEL;", LINE)
                    GoTo endwhile
                End If

                ' Read with the string helper rather than the Boolean one, so the trimmed text is
                ' assigned as it stands.
                If LINE.StartsWith("ISRCFFLIGHT;") Then
                    FLTFileReturn.IsRCFFlight = GetValueFromFLTLine("ISRCFFLIGHT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("RCFAIRPORT;") Then
                    FLTFileReturn.RCFAirport = GetValueFromFLTLine("RCFAIRPORT;", LINE)
                    GoTo endwhile
                End If

                ' "CONTFUELDEPDESTERA;X" does not start with "CONTFUELDEPDEST;", so the ERA
                ' variant below still receives its own lines.
                If LINE.StartsWith("CONTFUELDEPDEST;") Then
                    FLTFileReturn.ContingencyFuelDepDest = GetValueFromFLTLine("CONTFUELDEPDEST;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CONTFUELDEPDESTERA;") Then
                    FLTFileReturn.ContingencyFuelDepDestIfERAEnabled = GetValueFromFLTLine("CONTFUELDEPDESTERA;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CONTFUELDESTALT;") Then
                    FLTFileReturn.ContingencyFuelDESTALTN = GetValueFromFLTLine("CONTFUELDESTALT;", LINE)
                    GoTo endwhile
                End If

                ' A Boolean key: "true", "TRUE" and " True " all give True, and any other value
                ' gives False.
                If LINE.StartsWith("CONTFUELERAREQUIRED;") Then
                    FLTFileReturn.IsERAAirportRequired = GetBooleanValueFromFLTLine("CONTFUELERAREQUIRED;", LINE)
                    GoTo endwhile
                End If

                ' The RCF fuel keys are matched exactly as spelled, DP and DEP included, so a line
                ' using the other spelling matches a different check or none.
                If LINE.StartsWith("RCFFUELDPDEST;") Then
                    FLTFileReturn.RCFFuelDPDest = GetValueFromFLTLine("RCFFUELDPDEST;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("RCFFUELDEPDEST2;") Then
                    FLTFileReturn.RCFFuelDepRCFDest2 = GetValueFromFLTLine("RCFFUELDEPDEST2;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("RCFFUELDPDEST2ERA;") Then
                    FLTFileReturn.RCFFuelDepDest2IfERAEnabled = GetValueFromFLTLine("RCFFUELDPDEST2ERA;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("RCFFUELDEST2ALT;") Then
                    FLTFileReturn.RCFFuelDEST2ALTN = GetValueFromFLTLine("RCFFUELDEST2ALT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("RCFFUELERAREQUIRED;") Then
                    FLTFileReturn.IsRCFERAAirportRequired = GetBooleanValueFromFLTLine("RCFFUELERAREQUIRED;", LINE)
                    GoTo endwhile
                End If

                ' These RCF and EASA flags all go through the Boolean helper, so a value such as
                ' "1" reads as False.
                If LINE.StartsWith("ISRCFFUELERAFLIGHT;") Then
                    FLTFileReturn.IsRCFERAFlight = GetBooleanValueFromFLTLine("ISRCFFUELERAFLIGHT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("USEEASAFUELSCHEME;") Then
                    FLTFileReturn.UseEasaFuelScheme = GetBooleanValueFromFLTLine("USEEASAFUELSCHEME;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("RCFWAYP;") Then
                    FLTFileReturn.RCFWaypoint = GetValueFromFLTLine("RCFWAYP;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("RCFATC;") Then
                    FLTFileReturn.RCFRoute = GetValueFromFLTLine("RCFATC;", LINE)
                    GoTo endwhile
                End If
                ' RCFALT; does not take RCFALTATC; lines, since the semicolon must follow RCFALT
                ' directly.
                If LINE.StartsWith("RCFALT;") Then
                    FLTFileReturn.RCFALT = GetValueFromFLTLine("RCFALT;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("RCFALTATC;") Then
                    FLTFileReturn.RCFALTRoute = GetValueFromFLTLine("RCFALTATC;", LINE)
                    GoTo endwhile
                End If
                ' ISERAFLIGHT; and ISEROPSETOPS; are read as text, not through the Boolean helper.
                If LINE.StartsWith("ISERAFLIGHT;") Then
                    FLTFileReturn.IsERAFlight = GetValueFromFLTLine("ISERAFLIGHT;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("ERAAIRPORT;") Then
                    FLTFileReturn.ERAAirport = GetValueFromFLTLine("ERAAIRPORT;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("ISEROPSETOPS;") Then
                    FLTFileReturn.IsEropsEtops = GetValueFromFLTLine("ISEROPSETOPS;", LINE)
                    GoTo endwhile
                End If
                ' WINDTYPE; needs its semicolon right after WINDTYPE, so WINDTYPEVALUE; lines fall
                ' through to the next check.
                If LINE.StartsWith("WINDTYPE;") Then
                    FLTFileReturn.WindType = GetValueFromFLTLine("WINDTYPE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("WINDTYPEVALUE;") Then
                    FLTFileReturn.WindTypeValue = GetValueFromFLTLine("WINDTYPEVALUE;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("WINDMONTH;") Then
                    FLTFileReturn.WindMonth = GetValueFromFLTLine("WINDMONTH;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("WINDPROB;") Then
                    FLTFileReturn.WindProb = GetValueFromFLTLine("WINDPROB;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("ACFTCONFIG;") Then
                    FLTFileReturn.AircraftConfiguration = GetValueFromFLTLine("ACFTCONFIG;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("TAKEOFFALTERNATE;") Then
                    FLTFileReturn.TakeOffAlternate = GetValueFromFLTLine("TAKEOFFALTERNATE;", LINE)
                    GoTo endwhile
                End If
                ' CRUISEPROFILE; does not match ALTERNATESCRUISEPROFILE; or HOLDINGCRUISEPROFILE;,
                ' because those lines begin with other letters.
                If LINE.StartsWith("CRUISEPROFILE;") Then
                    FLTFileReturn.CruiseProfile = GetValueFromFLTLine("CRUISEPROFILE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALTERNATESCRUISEPROFILE;") Then
                    FLTFileReturn.AlternateCruiseProfile = GetValueFromFLTLine("ALTERNATESCRUISEPROFILE;", LINE)
                    GoTo endwhile
                End If
                ' MIXPROFILE; fills InterpolatedCruiseProfileMachIndex. HOLDINGMIXPROFILE; has its
                ' own check further down.
                If LINE.StartsWith("MIXPROFILE;") Then
                    FLTFileReturn.InterpolatedCruiseProfileMachIndex = GetValueFromFLTLine("MIXPROFILE;", LINE)
                    GoTo endwhile
                End If

                ' SID; needs its semicolon right after SID, so SIDSOURCE; lines reach the next
                ' check.
                If LINE.StartsWith("SID;") Then
                    FLTFileReturn.SIDId = GetValueFromFLTLine("SID;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("SIDSOURCE;") Then
                    FLTFileReturn.SIDSource = GetValueFromFLTLine("SIDSOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPRWY;") Then
                    FLTFileReturn.DepartureRunway = GetValueFromFLTLine("DEPRWY;", LINE)
                    GoTo endwhile
                End If

                ' STAR; does not match STARSOURCE;, STARALT1; or the START markers, because each
                ' has a letter where STAR; has its semicolon.
                If LINE.StartsWith("STAR;") Then
                    FLTFileReturn.STARId = GetValueFromFLTLine("STAR;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARSOURCE;") Then
                    FLTFileReturn.STARSource = GetValueFromFLTLine("STARSOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DESTRWY;") Then
                    FLTFileReturn.DestinationRunway = GetValueFromFLTLine("DESTRWY;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARALT1;") Then
                    FLTFileReturn.STARALT1Id = GetValueFromFLTLine("STARALT1;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARALT1SOURCE;") Then
                    FLTFileReturn.STARALT1Source = GetValueFromFLTLine("STARALT1SOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT1RWY;") Then
                    FLTFileReturn.ALT1Runway = GetValueFromFLTLine("ALT1RWY;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARALT2;") Then
                    FLTFileReturn.STARALT2Id = GetValueFromFLTLine("STARALT2;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("STARALT2SOURCE;") Then
                    FLTFileReturn.STARALT2Source = GetValueFromFLTLine("STARALT2SOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2RWY;") Then
                    FLTFileReturn.ALT2Runway = GetValueFromFLTLine("ALT2RWY;", LINE)
                    GoTo endwhile
                End If

                ' STARTOALT; begins with START but matches none of the START markers, whose next
                ' letters differ. It therefore reaches this key check when no block is open.
                If LINE.StartsWith("STARTOALT;") Then
                    FLTFileReturn.STARTOALTId = GetValueFromFLTLine("STARTOALT;", LINE)
                    GoTo endwhile
                End If

                ' TOALTSTARSOURCE; and TOALTRWY; lines were not taken by the earlier TOALT; check,
                ' since that needs a semicolon right after TOALT.
                If LINE.StartsWith("TOALTSTARSOURCE;") Then
                    FLTFileReturn.STARTOALTSource = GetValueFromFLTLine("TOALTSTARSOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("TOALTRWY;") Then
                    FLTFileReturn.TOALTRunway = GetValueFromFLTLine("TOALTRWY;", LINE)
                    GoTo endwhile
                End If

                ' DEPALT1; does not take DEPALT1SOURCE; lines, and DEPTYPEALT1; begins with other
                ' letters altogether.
                If LINE.StartsWith("DEPALT1;") Then
                    FLTFileReturn.DEPALT1Id = GetValueFromFLTLine("DEPALT1;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPALT1SOURCE;") Then
                    FLTFileReturn.DEPALT1Source = GetValueFromFLTLine("DEPALT1SOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPTYPEALT1;") Then
                    ' This Enum.TryParse overload is case-sensitive and also accepts numeric text.
                    ' On failure it writes the enum's zero value. Because the property is passed
                    ' ByRef, VB copies that result back, so an unparsable value resets DEPTYPEALT1
                    ' instead of leaving its earlier value.
                    [Enum].TryParse(GetValueFromFLTLine("DEPTYPEALT1;", LINE), FLTFileReturn.DEPTYPEALT1)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPALT2;") Then
                    FLTFileReturn.DEPALT2Id = GetValueFromFLTLine("DEPALT2;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPALT2SOURCE;") Then
                    FLTFileReturn.DEPALT2Source = GetValueFromFLTLine("DEPALT2SOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPTYPEALT2;") Then
                    ' As with DEPTYPEALT1, text that does not parse resets DEPTYPEALT2 to the
                    ' enum's zero value.
                    [Enum].TryParse(GetValueFromFLTLine("DEPTYPEALT2;", LINE), FLTFileReturn.DEPTYPEALT2)
                    GoTo endwhile
                End If

                ' DEPTOALT; and DEPTOALTSOURCE; are told apart by the character after DEPTOALT.
                If LINE.StartsWith("DEPTOALT;") Then
                    FLTFileReturn.DEPTOALTId = GetValueFromFLTLine("DEPTOALT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPTOALTSOURCE;") Then
                    FLTFileReturn.DEPTOALTSource = GetValueFromFLTLine("DEPTOALTSOURCE;", LINE)
                    GoTo endwhile
                End If

                ' APPROACH; needs its semicolon right after APPROACH, so the path-identifier keys
                ' and the ALT1, ALT2 and TOALT approach keys each reach their own checks.
                If LINE.StartsWith("APPROACH;") Then
                    FLTFileReturn.ApproachId = GetValueFromFLTLine("APPROACH;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("APPROACHPATHIDENTIFIER;") Then
                    FLTFileReturn.ApproachPathIdentifier = GetValueFromFLTLine("APPROACHPATHIDENTIFIER;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("APPROACHALT1;") Then
                    FLTFileReturn.ApproachALT1Id = GetValueFromFLTLine("APPROACHALT1;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("APPROACHALT1PATHIDENTIFIER;") Then
                    FLTFileReturn.ApproachALT1PathIdentifier = GetValueFromFLTLine("APPROACHALT1PATHIDENTIFIER;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("APPROACHALT2;") Then
                    FLTFileReturn.ApproachALT2Id = GetValueFromFLTLine("APPROACHALT2;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("APPROACHALT2PATHIDENTIFIER;") Then
                    FLTFileReturn.ApproachALT2PathIdentifier = GetValueFromFLTLine("APPROACHALT2PATHIDENTIFIER;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("APPROACHTOALT;") Then
                    FLTFileReturn.ApproachTOALTId = GetValueFromFLTLine("APPROACHTOALT;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("APPROACHTOALTPATHIDENTIFIER;") Then
                    FLTFileReturn.ApproachTOALTPathIdentifier = GetValueFromFLTLine("APPROACHTOALTPATHIDENTIFIER;", LINE)
                    GoTo endwhile
                End If

                ' Stored as text in MinContigencyFuel, with the field name spelled as it is.
                If LINE.StartsWith("MINCONTFUEL;") Then
                    FLTFileReturn.MinContigencyFuel = GetValueFromFLTLine("MINCONTFUEL;", LINE)
                    GoTo endwhile
                End If

                ' The keys INCLUDECONTIGENCYINTIME; and CALCULATECONTIGENCYTOALTERNATE; must
                ' appear in the file with exactly this spelling to match.
                If LINE.StartsWith("INCLUDECONTIGENCYINTIME;") Then
                    FLTFileReturn.IncludeContigencyTimeInEndurance = GetBooleanValueFromFLTLine("INCLUDECONTIGENCYINTIME;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CALCULATECONTIGENCYTOALTERNATE;") Then
                    FLTFileReturn.CalculateContigencyToAlternates = GetBooleanValueFromFLTLine("CALCULATECONTIGENCYTOALTERNATE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CONTINGENCYFUELISFIXED;") Then
                    FLTFileReturn.ContingencyFuelIsFixed = GetBooleanValueFromFLTLine("CONTINGENCYFUELISFIXED;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CONTINGENCYMINUTESISLESSER;") Then
                    FLTFileReturn.ContingencyMinutesIsLesser = GetBooleanValueFromFLTLine("CONTINGENCYMINUTESISLESSER;", LINE)
                    GoTo endwhile
                End If

                ' CONTINGENCYPERCENTAGE; is spelled differently from the keys above, and it fills
                ' ContigencyPercentage as text.
                If LINE.StartsWith("CONTINGENCYPERCENTAGE;") Then
                    FLTFileReturn.ContigencyPercentage = GetValueFromFLTLine("CONTINGENCYPERCENTAGE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEFAULTSIDDISTANCE;") Then
                    FLTFileReturn.DefaultSIDDistance = GetValueFromFLTLine("DEFAULTSIDDISTANCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEFAULTSTARDISTANCE;") Then
                    FLTFileReturn.DefaultSTARDistance = GetValueFromFLTLine("DEFAULTSTARDISTANCE;", LINE)
                    GoTo endwhile
                End If

                ' LSS; and FSS; are Boolean keys, so an empty value leaves the field False.
                If LINE.StartsWith("LSS;") Then
                    FLTFileReturn.UseLSS = GetBooleanValueFromFLTLine("LSS;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FSS;") Then
                    FLTFileReturn.UseFSS = GetBooleanValueFromFLTLine("FSS;", LINE)
                    GoTo endwhile
                End If

                ' The four collapse flags use the Boolean helper, and each is set from its own key
                ' only.
                If LINE.StartsWith("MAINROUTESIDCOLLAPSED;") Then
                    FLTFileReturn.MainRouteSIDCollapsed = GetBooleanValueFromFLTLine("MAINROUTESIDCOLLAPSED;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("MAINROUTESTARCOLLAPSED;") Then
                    FLTFileReturn.MainRouteSTARCollapsed = GetBooleanValueFromFLTLine("MAINROUTESTARCOLLAPSED;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALTERNATEROUTESIDMISSEDAPPROACHCOLLAPSED;") Then
                    FLTFileReturn.AlternateRouteSIDMissedApproachCollapsed = GetBooleanValueFromFLTLine("ALTERNATEROUTESIDMISSEDAPPROACHCOLLAPSED;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALTERNATEROUTESTARCOLLAPSED;") Then
                    FLTFileReturn.AlternateRouteSTARCollapsed = GetBooleanValueFromFLTLine("ALTERNATEROUTESTARCOLLAPSED;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PAXTYPESTRING;") Then
                    FLTFileReturn.PaxTypeString = GetValueFromFLTLine("PAXTYPESTRING;", LINE)
                    GoTo endwhile
                End If

                ' The taxi keys also go through ToUpper, so they match in any letter case.
                If LINE.ToUpper.StartsWith("TAXIFUEL;") Then
                    FLTFileReturn.TaxiOutFuel = GetValueFromFLTLine("TAXIFUEL;", LINE)
                    GoTo endwhile
                End If

                ' TAXIINFUEL; and TAXIFUEL; differ in the letter after TAXI, so neither takes the
                ' other's line.
                If LINE.ToUpper.StartsWith("TAXIINFUEL;") Then
                    FLTFileReturn.TaxiInFuel = GetValueFromFLTLine("TAXIINFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.ToUpper.StartsWith("TAXITIME;") Then
                    FLTFileReturn.TaxiOutTime = GetValueFromFLTLine("TAXITIME;", LINE)
                    GoTo endwhile
                End If

                If LINE.ToUpper.StartsWith("TAXIINTIME;") Then
                    FLTFileReturn.TaxiInTime = GetValueFromFLTLine("TAXIINTIME;", LINE)
                    GoTo endwhile
                End If

                ' MINALTFUEL;, DESTAPPROACHFUEL; and ALTAPPROACHFUEL; are stored as text without
                ' any numeric check in this reader.
                If LINE.StartsWith("MINALTFUEL;") Then
                    FLTFileReturn.MinAltFuel = GetValueFromFLTLine("MINALTFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DESTAPPROACHFUEL;") Then
                    FLTFileReturn.DestApproachFuel = GetValueFromFLTLine("DESTAPPROACHFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALTAPPROACHFUEL;") Then
                    FLTFileReturn.AltApproachFuel = GetValueFromFLTLine("ALTAPPROACHFUEL;", LINE)
                    GoTo endwhile
                End If

                ' A Boolean key that sets UseStandardLuggage. It has no effect on
                ' TotalLuggageUnit.
                If LINE.StartsWith("ENABLESTDLUGGAGE;") Then
                    FLTFileReturn.UseStandardLuggage = GetBooleanValueFromFLTLine("ENABLESTDLUGGAGE;", LINE)
                    GoTo endwhile
                End If

                ' ATCOTHERINFO; and ATCDISPATCHEROTHERINFO; are separate keys, and the second
                ' fills the Item18 field.
                If LINE.StartsWith("ATCOTHERINFO;") Then
                    FLTFileReturn.ATCOtherInfo = GetValueFromFLTLine("ATCOTHERINFO;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ATCDISPATCHEROTHERINFO;") Then
                    FLTFileReturn.ATCDispatcherOtherInfoItem18 = GetValueFromFLTLine("ATCDISPATCHEROTHERINFO;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FUEL;") Then
                    FLTFileReturn.CalculatedFuel = GetValueFromFLTLine("FUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("SCHGUID;") Then
                    FLTFileReturn.SchGuid = GetValueFromFLTLine("SCHGUID;", LINE)
                    GoTo endwhile
                End If

                ' ZZZZASDEP; does not catch ZZZZASDEST; lines, because the character after
                ' ZZZZASDE differs.
                If LINE.StartsWith("ZZZZASDEP;") Then
                    FLTFileReturn.ZZZZAsDep = GetBooleanValueFromFLTLine("ZZZZASDEP;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ZZZZASDEST;") Then
                    FLTFileReturn.ZZZZAsDest = GetBooleanValueFromFLTLine("ZZZZASDEST;", LINE)
                    GoTo endwhile
                End If

                ' Crew lists arrive as one value per key. This reader stores the trimmed text
                ' without splitting it, so any separators inside are kept.
                If LINE.StartsWith("CREWNAMES;") Then
                    FLTFileReturn.CrewNames = GetValueFromFLTLine("CREWNAMES;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CREWWEIGHTS;") Then
                    FLTFileReturn.CrewWeights = GetValueFromFLTLine("CREWWEIGHTS;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CREWARMS;") Then
                    FLTFileReturn.CrewArms = GetValueFromFLTLine("CREWARMS;", LINE)
                    GoTo endwhile
                End If

                ' CATERINGWEIGHT; and CATERINGARM; each store one text value.
                If LINE.StartsWith("CATERINGWEIGHT;") Then
                    FLTFileReturn.CateringWeight = GetValueFromFLTLine("CATERINGWEIGHT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CATERINGARM;") Then
                    FLTFileReturn.CateringArm = GetValueFromFLTLine("CATERINGARM;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CREWGSM;") Then
                    FLTFileReturn.CrewGSMNumbers = GetValueFromFLTLine("CREWGSM;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CREWIDNUMBERS;") Then
                    FLTFileReturn.CrewIdNumbers = GetValueFromFLTLine("CREWIDNUMBERS;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CREWROLES;") Then
                    FLTFileReturn.CrewRoles = GetValueFromFLTLine("CREWROLES;", LINE)
                    GoTo endwhile
                End If

                ' ATCSSR; and ATCEQUIP; fill separate fields from their own keys.
                If LINE.StartsWith("ATCSSR;") Then
                    FLTFileReturn.ATCSSR = GetValueFromFLTLine("ATCSSR;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ATCEQUIP;") Then
                    FLTFileReturn.ATCEquipment = GetValueFromFLTLine("ATCEQUIP;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("MINGAINLOSS;") Then
                    FLTFileReturn.MinimumGainLoss = GetValueFromFLTLine("MINGAINLOSS;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ATCTYPEOFFLIGHT;") Then
                    FLTFileReturn.ATCTypeOfFlight = GetValueFromFLTLine("ATCTYPEOFFLIGHT;", LINE)
                    GoTo endwhile
                End If

                ' The three SID/STAR-in-ATC flags are independent, and none of their keys is a
                ' prefix of another.
                If LINE.StartsWith("USESIDSTARINATC;") Then
                    FLTFileReturn.IncludeSIDSTARInATCRoute = GetBooleanValueFromFLTLine("USESIDSTARINATC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("USESIDINATC;") Then
                    FLTFileReturn.IncludeSIDInATCRoute = GetBooleanValueFromFLTLine("USESIDINATC;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("USESTARINATC;") Then
                    FLTFileReturn.IncludeSTARInATCRoute = GetBooleanValueFromFLTLine("USESTARINATC;", LINE)
                    GoTo endwhile
                End If

                ' NEXTLEGFUEL; is case-sensitive, unlike the NEXTLEG keys checked through ToUpper
                ' above.
                If LINE.StartsWith("NEXTLEGFUEL;") Then
                    FLTFileReturn.NextLegFuel = GetValueFromFLTLine("NEXTLEGFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("EXTRAFUELUPPERBOUND;") Then
                    FLTFileReturn.ExtraFuelUpperBound = GetValueFromFLTLine("EXTRAFUELUPPERBOUND;", LINE)
                    GoTo endwhile
                End If

                ' Only the presence of the key matters: the rest of the line is not read, and no
                ' value can turn the flag off.
                If LINE.StartsWith("USESPECATCROUTINGFORFILING") Then
                    FLTFileReturn.UseSpecifiedATCRoutingForFiling = True
                    GoTo endwhile
                End If

                ' Only a line that begins with exactly "DISABLEFUELCHECKS;True", in that letter
                ' case, sets the flag. Any other value, including "true" or "False", leaves the
                ' field as it was. The other ";True" keys below follow the same rule.
                If LINE.StartsWith("DISABLEFUELCHECKS;True") Then
                    FLTFileReturn.DisableFuelChecks = True
                    GoTo endwhile
                End If

                ' The interval is stored as text.
                If LINE.StartsWith("FUELCHECKATLEASTEVERY;") Then
                    FLTFileReturn.FuelCheckAtLeastEvery = GetValueFromFLTLine("FUELCHECKATLEASTEVERY;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("AIRCRAFTSOURCE;") Then
                    FLTFileReturn.AircraftSource = GetValueFromFLTLine("AIRCRAFTSOURCE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("AIRCRAFTDATA;") Then
                    FLTFileReturn.AircraftData = GetValueFromFLTLine("AIRCRAFTDATA;", LINE)
                    GoTo endwhile
                End If

                ' This key is written in mixed case and compared as is. It can match only on lines
                ' after the first, because the first line is upper-cased before parsing.
                If LINE.StartsWith("PPSCalculationMode;") Then
                    FLTFileReturn.PPSCalculationMode = GetValueFromFLTLine("PPSCalculationMode;", LINE)
                    GoTo endwhile
                End If

                ' STAYTIME;, STAYFUEL; and STAYINFO; were not taken by STA; earlier, because the
                ' fourth character is Y.
                If LINE.StartsWith("STAYTIME;") Then
                    FLTFileReturn.STAYTime = GetValueFromFLTLine("STAYTIME;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("STAYFUEL;") Then
                    FLTFileReturn.STAYFuel = GetValueFromFLTLine("STAYFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("STAYINFO;") Then
                    FLTFileReturn.STAYInfo = GetValueFromFLTLine("STAYINFO;", LINE)
                    GoTo endwhile
                End If

                ' On the first line, upper-casing turns True into TRUE, so these ;True keys cannot
                ' match there.
                If LINE.StartsWith("DISABLEETOPSEENTEEXT;True") Then
                    FLTFileReturn.DisableETOPS_E_ENT_E_EXT = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("DISABLEETPPOINTS;True") Then
                    FLTFileReturn.DisableETPPoints = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALT2ASINFOONLY;True") Then
                    FLTFileReturn.UseALT2AsInfoOnly = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("ISOLATEDAERODROME;True") Then
                    FLTFileReturn.UseIsolatedAerodromeProcedure = True
                    GoTo endwhile
                End If

                ' FUELPRICECURRENCY;, FUELPRICE; and FUELPRICEPERLBS; are kept apart by the
                ' character after FUELPRICE, so their order does not matter.
                If LINE.StartsWith("FUELPRICECURRENCY;") Then
                    FLTFileReturn.FuelPriceCurrency = GetValueFromFLTLine("FUELPRICECURRENCY;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FUELPRICE;") Then
                    FLTFileReturn.FuelCostPerLiter = GetValueFromFLTLine("FUELPRICE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FUELPRICEPERLBS;") Then
                    FLTFileReturn.FuelCostPerLbs = GetValueFromFLTLine("FUELPRICEPERLBS;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("AIRCRAFTPRICE;") Then
                    FLTFileReturn.AircraftPrice = GetValueFromFLTLine("AIRCRAFTPRICE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("USEEURASDEFAULTCURRENCY;True") Then
                    FLTFileReturn.UseEuroAsDefaultCurrency = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("NONJAR;True") Then
                    FLTFileReturn.NONJAR = True
                    GoTo endwhile
                End If

                ' Matched without the semicolon, so any line that begins with AVOIDFIR is taken
                ' here.
                If LINE.StartsWith("AVOIDFIR") Then
                    ' Replace removes only the exact text AVOIDFIR;. "AVOIDFIR;X" gives "X", while
                    ' "AVOIDFIRS;X" is stored whole.
                    FLTFileReturn.AvoidFIR = GetValueFromFLTLine("AVOIDFIR;", LINE)
                    GoTo endwhile
                End If

                ' Matched without the semicolon, so any line that begins with ATCRULE is taken
                ' here.
                If LINE.StartsWith("ATCRULE") Then
                    ' As with AVOIDFIR, a line such as "ATCRULES;X" matches here and is stored
                    ' with its key, because "ATCRULE;" does not occur in it.
                    FLTFileReturn.ATCFlightRules = GetValueFromFLTLine("ATCRULE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALLOWUNDERFUEL;True") Then
                    FLTFileReturn.AllowUnderFuel = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("SHOWMASSBALANCEWARNINGS;True") Then
                    FLTFileReturn.ShowMassBalanceWarnings = True
                    GoTo endwhile
                End If

                If LINE.StartsWith("ENABLEOPTFL;True") Then
                    FLTFileReturn.EnableFlightlevelOptimization = True
                    GoTo endwhile
                End If

                ' AFTNAddresses; and DeselectedAFTNAddresses; are mixed-case keys, so they match
                ' only in this exact case and not on the upper-cased first line.
                If LINE.StartsWith("AFTNAddresses;") Then
                    FLTFileReturn.AFTNAddresses = GetValueFromFLTLine("AFTNAddresses;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DeselectedAFTNAddresses;") Then
                    FLTFileReturn.DeselectedAFTNAddresses = GetValueFromFLTLine("DeselectedAFTNAddresses;", LINE)
                    GoTo endwhile
                End If

                'mass and balance related attributes 

                If LINE.StartsWith("LOADTYPE;") Then
                    ' An empty value replaces the default "1" with an empty string, because there
                    ' is no non-empty check here like the one used for TOALT;.
                    FLTFileReturn.LoadType = GetValueFromFLTLine("LOADTYPE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ZEROFUELMASS;") Then
                    FLTFileReturn.ZeroFuelMass = GetValueFromFLTLine("ZEROFUELMASS;", LINE)
                    GoTo endwhile
                End If

                ' CARGO; sets TotalLuggage. CARGODISTR; lines do not match here, because the
                ' semicolon must follow CARGO directly.
                If LINE.StartsWith("CARGO;") Then
                    FLTFileReturn.TotalLuggage = GetValueFromFLTLine("CARGO;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("CARGODISTR;") Then
                    FLTFileReturn.CargoMassDistr = GetValueFromFLTLine("CARGODISTR;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("LASTCARGOVALUE;") Then
                    FLTFileReturn.LastCargoValue = GetValueFromFLTLine("LASTCARGOVALUE;", LINE)
                    GoTo endwhile
                End If

                ' SHOULDCARRYMAXLOAD; and ALLOWCARGOOFFLOAD; are Boolean keys.
                If LINE.StartsWith("SHOULDCARRYMAXLOAD;") Then
                    FLTFileReturn.ShouldCarryMaxLoad = GetBooleanValueFromFLTLine("SHOULDCARRYMAXLOAD;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ALLOWCARGOOFFLOAD;") Then
                    FLTFileReturn.AllowCargoOffLoad = GetBooleanValueFromFLTLine("ALLOWCARGOOFFLOAD;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("AIRCRAFTSPEEDDEV;") Then
                    FLTFileReturn.AircraftSpeedDeviation = GetValueFromFLTLine("AIRCRAFTSPEEDDEV;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("AIRCRAFTFUELDEVPCT;") Then
                    FLTFileReturn.AircraftFuelDevPct = GetValueFromFLTLine("AIRCRAFTFUELDEVPCT;", LINE)
                    GoTo endwhile
                End If

                ' DRYOPERATINGMASS; does not take DRYOPERATINGMASSUSERSPECIFIED; lines, so the
                ' user-specified value has its own field.
                If LINE.StartsWith("DRYOPERATINGMASS;") Then
                    FLTFileReturn.DryOperatingMass = GetValueFromFLTLine("DRYOPERATINGMASS;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DRYOPERATINGMASSUSERSPECIFIED;") Then
                    FLTFileReturn.DryOperatingMassUserSpecified = GetValueFromFLTLine("DRYOPERATINGMASSUSERSPECIFIED;", LINE)
                    GoTo endwhile
                End If

                ' The base TAKEOFFMASSLIMIT; key and its three suffixed variants each fill
                ' separate fields, and the semicolon keeps the shorter key from matching the
                ' longer ones.
                If LINE.StartsWith("TAKEOFFMASSLIMIT;") Then
                    FLTFileReturn.TakeOffMassLimit = GetValueFromFLTLine("TAKEOFFMASSLIMIT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("TAKEOFFMASSLIMITUSERSPECIFIED;") Then
                    FLTFileReturn.TakeOffMassLimitUserSpecified = GetValueFromFLTLine("TAKEOFFMASSLIMITUSERSPECIFIED;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("TAKEOFFMASSLIMITRUNWAYANALYSIS;") Then
                    FLTFileReturn.TakeOffMassLimitRunwayAnalysis = GetValueFromFLTLine("TAKEOFFMASSLIMITRUNWAYANALYSIS;", LINE)
                    GoTo endwhile
                End If


                If LINE.StartsWith("TAKEOFFMASSLIMITDRIFTDOWNANALYSIS;") Then
                    FLTFileReturn.TakeOffMassLimitDriftdownAnalysis = GetValueFromFLTLine("TAKEOFFMASSLIMITDRIFTDOWNANALYSIS;", LINE)
                    GoTo endwhile
                End If

                ' The landing mass keys follow the same pattern as the take-off ones.
                If LINE.StartsWith("LANDINGMASSLIMIT;") Then
                    FLTFileReturn.LandingMassLimit = GetValueFromFLTLine("LANDINGMASSLIMIT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("LANDINGMASSLIMITUSERSPECIFIED;") Then
                    FLTFileReturn.LandingMassLimitUserSpecified = GetValueFromFLTLine("LANDINGMASSLIMITUSERSPECIFIED;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("LANDINGMASSLIMITRUNWAYANALYSIS;") Then
                    FLTFileReturn.LandingMassLimitRunwayAnalysis = GetValueFromFLTLine("LANDINGMASSLIMITRUNWAYANALYSIS;", LINE)
                    GoTo endwhile
                End If

                ' Free text is trimmed only at its ends, so inner spacing survives. Any
                ' "FREETEXT1;" inside the value is removed as well.
                If LINE.StartsWith("FREETEXT1;") Then
                    FLTFileReturn.Freetext1 = GetValueFromFLTLine("FREETEXT1;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FREETEXT2;") Then
                    FLTFileReturn.Freetext2 = GetValueFromFLTLine("FREETEXT2;", LINE)
                    GoTo endwhile
                End If


                If LINE.StartsWith("FREETEXT3;") Then
                    FLTFileReturn.Freetext3 = GetValueFromFLTLine("FREETEXT3;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FUELPOLICYTXT;") Then
                    FLTFileReturn.FuelPolicyComment = GetValueFromFLTLine("FUELPOLICYTXT;", LINE)
                    GoTo endwhile
                End If

                ' FINALMIN; and FINALFUEL; fill the minutes field and the pounds field.
                If LINE.StartsWith("FINALMIN;") Then
                    FLTFileReturn.FinalFuelInMin = GetValueFromFLTLine("FINALMIN;", LINE)
                    GoTo endwhile
                End If


                ' ADDITIONALFUEL; needs its semicolon right after FUEL, so ADDITIONALSIDDIST; and
                ' the other ADDITIONAL keys reach their own checks.
                If LINE.StartsWith("ADDITIONALFUEL;") Then
                    FLTFileReturn.AdditionalFuelInLbs = GetValueFromFLTLine("ADDITIONALFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("FINALFUEL;") Then
                    FLTFileReturn.FinalFuelInLbs = GetValueFromFLTLine("FINALFUEL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ADDFUELMIN;") Then
                    FLTFileReturn.AdditionalFuelInMin = GetValueFromFLTLine("ADDFUELMIN;", LINE)
                    GoTo endwhile
                End If


                ' The holding keys are all prefixed HOLDING, and each is told apart from the
                ' others by the letters that follow.
                If LINE.StartsWith("HOLDINGTYPE;") Then
                    FLTFileReturn.HoldingType = GetValueFromFLTLine("HOLDINGTYPE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("HOLDINGSPECIFICATION;") Then
                    FLTFileReturn.HoldingSpecification = GetValueFromFLTLine("HOLDINGSPECIFICATION;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("HOLDINGCRUISEPROFILE;") Then
                    FLTFileReturn.HoldingFuelCruiseProfile = GetValueFromFLTLine("HOLDINGCRUISEPROFILE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("HOLDINGMIXPROFILE;") Then
                    FLTFileReturn.InterpolatedHoldingFuelCruiseProfileMachIndex = GetValueFromFLTLine("HOLDINGMIXPROFILE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("HOLDINGFUELMANUAL;") Then
                    FLTFileReturn.HoldingFuelManuel = GetValueFromFLTLine("HOLDINGFUELMANUAL;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("BALFUEL;") Then
                    FLTFileReturn.BallastFuel = GetValueFromFLTLine("BALFUEL;", LINE)
                    GoTo endwhile
                End If

                ' DEPFUELPRICE; does not take DEPFUELPRICECURRENCY; lines, so the amount and the
                ' currency stay in separate fields.
                If LINE.StartsWith("DEPFUELPRICE;") Then
                    FLTFileReturn.DepFuelPrice = GetValueFromFLTLine("DEPFUELPRICE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DEPFUELPRICECURRENCY;") Then
                    FLTFileReturn.DepFuelPriceCurrency = GetValueFromFLTLine("DEPFUELPRICECURRENCY;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DESTFUELPRICE;") Then
                    FLTFileReturn.DestFuelPrice = GetValueFromFLTLine("DESTFUELPRICE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("DESTFUELPRICECURRENCY;") Then
                    FLTFileReturn.DestFuelPriceCurrency = GetValueFromFLTLine("DESTFUELPRICECURRENCY;", LINE)
                    GoTo endwhile
                End If


                If LINE.StartsWith("ICINGPERCENTAGE;") Then
                    FLTFileReturn.IcingPercentage = GetValueFromFLTLine("ICINGPERCENTAGE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("EXTERNALFLIGHTID;") Then
                    FLTFileReturn.ExternalFlightId = GetValueFromFLTLine("EXTERNALFLIGHTID;", LINE)
                    GoTo endwhile
                End If

                ' URFMILID; and URFID; differ in the letter after URF, so each goes to its own
                ' field.
                If LINE.StartsWith("URFMILID;") Then
                    FLTFileReturn.URFMilitaryId = GetValueFromFLTLine("URFMILID;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("URFID;") Then
                    FLTFileReturn.URFId = GetValueFromFLTLine("URFID;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("SCHEDULEFLIGHTID;") Then
                    FLTFileReturn.ScheduleFlightId = GetValueFromFLTLine("SCHEDULEFLIGHTID;", LINE)
                    GoTo endwhile
                End If

                ' EROPS; needs its semicolon right after EROPS, so EROPSALT; lines, already
                ' handled earlier, cannot reach here.
                If LINE.StartsWith("EROPS;") Then
                    FLTFileReturn.EROPS = GetValueFromFLTLine("EROPS;", LINE)
                    GoTo endwhile
                End If

                ' ISPDPFLIGHT; is a Boolean key, while the PDP values below are stored as text.
                If LINE.StartsWith("ISPDPFLIGHT;") Then
                    FLTFileReturn.IsPDPFlight = GetBooleanValueFromFLTLine("ISPDPFLIGHT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PDPALTERNATE;") Then
                    FLTFileReturn.PDPAlternate = GetValueFromFLTLine("PDPALTERNATE;", LINE)
                    GoTo endwhile
                End If

                ' PDPPOINT; does not match PDPPOINTLAT; or PDPPOINTLON;, which fill their own
                ' fields.
                If LINE.StartsWith("PDPPOINT;") Then
                    FLTFileReturn.PDPPoint = GetValueFromFLTLine("PDPPOINT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PDPPOINTLAT;") Then
                    FLTFileReturn.PDPPointLat = GetValueFromFLTLine("PDPPOINTLAT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PDPPOINTLON;") Then
                    FLTFileReturn.PDPPointLon = GetValueFromFLTLine("PDPPOINTLON;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PDPROUTEPOINTINDEX;") Then
                    FLTFileReturn.PDPRoutePointIndex = GetValueFromFLTLine("PDPROUTEPOINTINDEX;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PDPATCROUTE;") Then
                    FLTFileReturn.PDPATCRoute = GetValueFromFLTLine("PDPATCROUTE;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("PDPTRIPFUEL;") Then
                    FLTFileReturn.PDPTripFuel = GetValueFromFLTLine("PDPTRIPFUEL;", LINE)
                    GoTo endwhile
                End If


                If LINE.StartsWith("PDPTRIPTIME;") Then
                    FLTFileReturn.PDPTripTime = GetValueFromFLTLine("PDPTRIPTIME;", LINE)
                    GoTo endwhile
                End If


                ' The ADDITIONAL distance keys for SID, STAR and each alternate are separate, and
                ' none is a prefix of another.
                If LINE.StartsWith("ADDITIONALSIDDIST;") Then
                    FLTFileReturn.AdditionalSIDDistance = GetValueFromFLTLine("ADDITIONALSIDDIST;", LINE)
                    GoTo endwhile
                End If


                If LINE.StartsWith("ADDITIONALSTARDIST;") Then
                    FLTFileReturn.AdditionalSTARDistance = GetValueFromFLTLine("ADDITIONALSTARDIST;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ADDITIONALDEPDISTALT1;") Then
                    FLTFileReturn.AdditionalDEPALT1Distance = GetValueFromFLTLine("ADDITIONALDEPDISTALT1;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ADDITIONALDEPDISTALT2;") Then
                    FLTFileReturn.AdditionalDEPALT2Distance = GetValueFromFLTLine("ADDITIONALDEPDISTALT2;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("ADDITIONALDEPDISTTOALT;") Then
                    FLTFileReturn.AdditionalDEPTODistance = GetValueFromFLTLine("ADDITIONALDEPDISTTOALT;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ADDITIONALSTARDISTALT1;") Then
                    FLTFileReturn.AdditionalSTARALT1Distance = GetValueFromFLTLine("ADDITIONALSTARDISTALT1;", LINE)
                    GoTo endwhile
                End If

                If LINE.StartsWith("ADDITIONALSTARDISTALT2;") Then
                    FLTFileReturn.AdditionalSTARALT2Distance = GetValueFromFLTLine("ADDITIONALSTARDISTALT2;", LINE)
                    GoTo endwhile
                End If
                If LINE.StartsWith("ADDITIONALSTARDISTTOALT;") Then
                    FLTFileReturn.AdditionalSTARTODistance = GetValueFromFLTLine("ADDITIONALSTARDISTTOALT;", LINE)
                    GoTo endwhile
                End If

                ' DRAWSEOPSAPTS; is the last key tested. A line that gets past it unmatched
                ' reaches the next read with no field changed.
                If LINE.StartsWith("DRAWSEOPSAPTS;") Then
                    FLTFileReturn.DrawSingleEngineOpsAirports = GetBooleanValueFromFLTLine("DRAWSEOPSAPTS;", LINE)
                    GoTo endwhile
                End If

            End If

' Every key match and START marker jumps here to read the next line. ReadLine returns Nothing at
' the end of the text, which ends the loop. A section without an END marker runs to the end of the
' text and keeps what it collected.
endwhile:
            ' Reading happens only here, so every path through the loop body, whether by GoTo or
            ' by falling through, advances exactly one line.
            LINE = SReader.ReadLine

        End While

        ' The object is returned even when the text ended inside an open section. Nothing checks
        ' that the START and END markers paired up.
        Return FLTFileReturn

    End Function

    ''' <summary>
    ''' Removes every occurrence of the prefix, not only the leading one, then trims. For example,
    ''' prefix "ATC;" on "ATC;  DCT ATC; X " gives "DCT  X". The Replace is case-sensitive, and a
    ''' Nothing line gives "".
    ''' </summary>
    Private Function GetValueFromFLTLine(prefix As String, FLTLine As String) As String
        ' If the line is Nothing, this empty string is what gets trimmed and returned.
        Dim FLTLineContent As String = ""

        If Not FLTLine Is Nothing Then
            ' Replace compares characters exactly, so the prefix has to match the line's letter
            ' case. When the prefix is absent, the whole line comes back.
            FLTLineContent = FLTLine.Replace(prefix, "")
        End If
        ' Trim removes white space at both ends, so "DEP;  ABCD  " gives "ABCD". A key with no
        ' value gives "".
        Return FLTLineContent.Trim

    End Function

    ''' <summary>
    ''' Strips the prefix and parses the rest. Boolean.TryParse ignores letter case and surrounding
    ''' white space, so "LSS; true " gives True. Anything else, including "1", an empty value or a
    ''' Nothing line, gives False.
    ''' </summary>
    Private Function GetBooleanValueFromFLTLine(prefix As String, FLTLine As String) As Boolean
        ' A Boolean local starts as False, so False is returned for a Nothing line.
        Dim BooleanValueString As Boolean
        If Not FLTLine Is Nothing Then

            ' The TryParse result is not checked; on failure the out value is False, which is what
            ' is returned.
            Boolean.TryParse(FLTLine.Replace(prefix, ""), BooleanValueString)

        End If
        ' Returns True only when the remaining text parsed as a Boolean True value.
        Return BooleanValueString
    End Function

End Class
