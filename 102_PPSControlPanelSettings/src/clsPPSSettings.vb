' Reads and writes one account's PPS settings file as a flat list of text values. Load splits each
' non-blank line at the commas outside quotes and appends the pieces, so a value's position in the
' whole file, not its line, is its field number. The private Value property reads or writes one
' position by a PPSStamDataFields member, and the public properties pass through it to a property
' grid. Save writes the whole list back ten values to a line, so values no property exposes keep
' their place. Load must come first; otherwise Save writes only the fields that were set, padded
' with zeros.
Imports System.ComponentModel
Imports SelnoTix.Foundation.ConfigurationsFoundation

''' <summary>
''' The PPS program settings of the user's account: the company's ppsstam.dat in its configuration folder, values
''' separated by commas, ten to a line, in the order of PPSStamDataFields. The settings the PPS program page
''' shows are properties here (for its property grid); Save writes them back and keeps the other values.
''' </summary>
Public Class clsPPSSettings

    ''' <summary>
    ''' Used only to find the current account's configuration folder.
    ''' </summary>
    Private ReadOnly m_User As ASInterfaces.UserInterfaces.IUser
    ''' <summary>
    ''' The index into this list is the field number. Load replaces the list, Value reads and
    ''' changes it, and Save writes it out.
    ''' </summary>
    Private m_Values As New List(Of String)

    Public Sub New(ByVal User As ASInterfaces.UserInterfaces.IUser)
        m_User = User
    End Sub

    ''' <summary>
    ''' Hidden from the property grid. The path is built again on each read from the user's current
    ''' account, so Load and Save use whichever account is current when they are called.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property FileName As String
        Get
            Return IO.Path.Combine(SelnoTix.Legacy.MFileLocationsManager.Instance().CompanyConfigurationDir(m_User.CurrentAccount), "ppsstam.dat")
        End Get
    End Property

    Public Sub Load()
        m_Values = New List(Of String)
        ' When the file is missing, the list stays empty, so every getter returns "" and the first
        ' setter pads from position zero.
        If Not IO.File.Exists(FileName) Then Exit Sub
        For Each line In IO.File.ReadAllLines(FileName)
            ' Line breaks carry no meaning beyond ending a line. With two lines of ten values,
            ' field 12 is the third value on the second line.
            If line.Trim() <> "" Then m_Values.AddRange(SplitLine(line))
        Next
    End Sub

    Public Function Save() As Boolean
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
        Dim lines As New List(Of String)
        ' Writes ten values per line, so 23 values give lines of 10, 10 and 3. An empty list
        ' writes a file that holds just a line break.
        For i = 0 To m_Values.Count - 1 Step 10
            lines.Add(String.Join(",", m_Values.Skip(i).Take(10)))
        Next
        IO.File.WriteAllText(FileName, String.Join(vbCrLf, lines) & vbCrLf)
        ' Returns True whenever the write finishes; an IO error is thrown to the caller instead.
        Return True
    End Function

    ' A quoted value may hold commas ("LFFF,EDGG"); the quotes stay with it.
    Private Shared Function SplitLine(ByVal line As String) As List(Of String)
        Dim values As New List(Of String)
        Dim current As New Text.StringBuilder()
        Dim quoted = False
        For Each c In line
            ' The quote toggles the flag and is then appended like any other character. So
            ' a,"b,c",d splits into a, "b,c" and d with the quotes kept, and a trailing comma
            ' yields an empty last value.
            If c = """"c Then quoted = Not quoted
            If c = ","c AndAlso Not quoted Then
                values.Add(current.ToString())
                current.Clear()
            Else
                current.Append(c)
            End If
        Next
        values.Add(current.ToString())
        Return values
    End Function

    Private Property Value(ByVal field As PPSStamDataFields) As String
        Get
            ' The enum member serves as the list index. A position past the end reads as "", and
            ' surrounding quotes are stripped, so "b,c" comes back as b,c.
            Return If(field < m_Values.Count, m_Values(field).Trim(""""c), "")
        End Get
        Set(ByVal value As String)
            ' Setting a field beyond the end fills the gap with "0". With 5 values, setting field
            ' 8 adds positions 5 to 8, and then position 8 is overwritten.
            While m_Values.Count <= field
                m_Values.Add("0")
            End While
            ' Text holding a comma or a space is quoted so that SplitLine reads it back as a
            ' single value.
            m_Values(field) = If(value.Contains(",") OrElse value.Contains(" "), """" & value & """", value)
        End Set
    End Property

    ''' <summary>
    ''' Category groups the entry in the property grid, and the grid shows its Description. Each
    ''' property below passes its string straight to one field through Value.
    ''' </summary>
    <Category("Airport"), Description("Airport temperature")>
    Public Property AirportTemperature As String
        Get
            Return Value(PPSStamDataFields.AirportTemperature)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.AirportTemperature) = v
        End Set
    End Property

    <Category("Airport"), Description("Reference airport")>
    Public Property ReferenceAirport As String
        Get
            Return Value(PPSStamDataFields.ReferenceAirport)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.ReferenceAirport) = v
        End Set
    End Property

    <Category("Route"), Description("Distance added for a SID (NM)")>
    Public Property SIDAddDistance As String
        Get
            Return Value(PPSStamDataFields.SIDDist)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.SIDDist) = v
        End Set
    End Property

    <Category("Route"), Description("Distance added for a STAR (NM)")>
    Public Property STARAddDistance As String
        Get
            Return Value(PPSStamDataFields.STARDist)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.STARDist) = v
        End Set
    End Property

    <Category("Passengers"), Description("Passenger weight, aircraft below 12500 lbs")>
    Public Property PAXWeightBelow12500 As String
        Get
            Return Value(PPSStamDataFields.PAXWeightBelow12500)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.PAXWeightBelow12500) = v
        End Set
    End Property

    <Category("Passengers"), Description("Passenger weight, aircraft above 12500 lbs")>
    Public Property PAXWeightAbove12500 As String
        Get
            Return Value(PPSStamDataFields.PAXWeightAbove12500)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.PAXWeightAbove12500) = v
        End Set
    End Property

    <Category("Prices"), Description("Price of jet fuel per litre")>
    Public Property PriceJetFuel As String
        Get
            Return Value(PPSStamDataFields.PriceJetFuelLiter)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.PriceJetFuelLiter) = v
        End Set
    End Property

    <Category("Prices"), Description("Price of avgas per litre")>
    Public Property PriceAvgas As String
        Get
            Return Value(PPSStamDataFields.PriceAvGasLiter)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.PriceAvGasLiter) = v
        End Set
    End Property

    <Category("Prices"), Description("Ground time per leg")>
    Public Property GroundTime As String
        Get
            Return Value(PPSStamDataFields.PriceCalcGroundTimePerLeg)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.PriceCalcGroundTimePerLeg) = v
        End Set
    End Property

    <Category("Flight log"), Description("Top text, line 1")>
    Public Property TopText As String
        Get
            Return Value(PPSStamDataFields.FlightLogTopTextLine1)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.FlightLogTopTextLine1) = v
        End Set
    End Property

    <Category("Flight log"), Description("Bottom text, line 1")>
    Public Property BottomText As String
        Get
            Return Value(PPSStamDataFields.FlightLogBottomTextLine1)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.FlightLogBottomTextLine1) = v
        End Set
    End Property

    <Category("Flight log"), Description("Print wind and ATC on the flight log")>
    Public Property PrintWindATCOnFlightLog As String
        Get
            Return Value(PPSStamDataFields.FlightLogPrintWindATC)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.FlightLogPrintWindATC) = v
        End Set
    End Property

    <Category("Flight log"), Description("Alternate 2 information as standard")>
    Public Property Alt2InfoAsStandard As String
        Get
            Return Value(PPSStamDataFields.ALT2InfoAsStandard)
        End Get
        Set(ByVal v As String)
            Value(PPSStamDataFields.ALT2InfoAsStandard) = v
        End Set
    End Property

End Class
