''' <summary>
''' Models one loading station by its distance from a datum, the weight loaded on it, and a stored
''' moment equal to distance times weight. The moment is recomputed whenever the DistFromDatumCm or
''' WeightKg setter runs. Passengers and crew are kept as lists of clsAcftPax and clsAcftCrew
''' objects, and each object's Weight is added to or subtracted from WeightKg as it is added or
''' removed. Methods that change weight in several steps turn RaiseWeightChangedEvent off, so
''' listeners get only PaxNbChanged. They set the flag back to True in Finally. Caught exceptions
''' are rethrown as a new Exception whose message is the original's ToString text.
''' </summary>
Public Class clsAcftStation
#Region "Attributes"
    Private pId As Integer

    Private pStationName As String
    Private pDistFromDatumCm As Double = 0
    Private pWeightKg As Double = 0
    Private pMaxWeightKg As Double = 0
    ''' <summary>
    ''' The moment is stored rather than computed on read, and it changes only through the two
    ''' setters. Example: 250 cm and 80 kg give 20000 kg·cm.
    ''' </summary>
    Private pMomentKgCm As Double = 0
    Private pType As AcftstationType = AcftstationType.Fuel
    Private pPaxList As New List(Of clsAcftPax)
    Private pMaxPax As Integer ' regardless of station type, since they may put things on any station
    Private pCrewList As New List(Of clsAcftCrew)
    Private pMaxCrew As Integer
    Private pCrewId As Integer = 0

    ' flag that determines the whether or not to raise an event when Pax Number changes
    Private pRaisePaxNbChangedEvent As Boolean = True
    ' flag that determines whether to raise an event when weight changes
    Private pRaiseWeightChangedEvent As Boolean = True


    ' Number of infant on board
    Private pInfantsPax As Integer

    Private pPaxPriority As String = "" ' should be like Female, Male, Children ...
#End Region

#Region "Events"
    Public Event PaxNbChanged()
    Public Event WeightChanged()
    Public Event FuelChanged()

#End Region

#Region "Properties"
    Public Property Id() As Integer
        Get
            Return pId
        End Get
        Set(ByVal value As Integer)
            pId = value
        End Set
    End Property
    Public Property StationName() As String
        Get
            Return pStationName
        End Get
        Set(ByVal NewName As String)
            pStationName = NewName
        End Set
    End Property
    Public Property DistFromDatumCm() As Double
        Get
            Return pDistFromDatumCm
        End Get
        Set(ByVal NewDistance As Double)
            pDistFromDatumCm = NewDistance
            ' The current weight is reused, so moving a station updates its moment without
            ' touching its load.
            pMomentKgCm = pDistFromDatumCm * pWeightKg
        End Set
    End Property
    Public ReadOnly Property UI_DistFromDatumCM() As Double
        Get
            ' Only the displayed value is rounded, for example 123.456 becomes 123.46;
            ' DistFromDatumCm keeps full precision.
            Return System.Math.Round(DistFromDatumCm, 2)
        End Get
    End Property
    Public Property WeightKg() As Double
        Get
            Return pWeightKg
        End Get
        Set(ByVal New_KgWeight As Double)
            pWeightKg = New_KgWeight
            pMomentKgCm = pDistFromDatumCm * pWeightKg
            ' The event fires on every assignment, even one that repeats the old value, unless a
            ' caller has cleared the flag.
            If RaiseWeightChangedEvent Then
                RaiseEvent WeightChanged()
            End If

        End Set
    End Property
    Public Property MaxWeightKg() As Double
        Get
            Return pMaxWeightKg
        End Get
        Set(ByVal NewMaxWeight As Double)
            pMaxWeightKg = NewMaxWeight
        End Set
    End Property
    Public Property Type() As AcftstationType
        Get
            Return pType
        End Get
        Set(ByVal NewType As AcftstationType)
            pType = NewType
        End Set
    End Property
    Public ReadOnly Property MomentKgCm() As Double
        Get
            Return pMomentKgCm
        End Get
    End Property
    Public Property MaxPax() As Integer
        Get
            Return pMaxPax
        End Get
        Set(ByVal NewMaxPax As Integer)
            pMaxPax = NewMaxPax
        End Set
    End Property


    Public Property MaxCrew() As Integer
        Get
            Return pMaxCrew
        End Get
        Set(ByVal NewMaxCrew As Integer)
            pMaxCrew = NewMaxCrew
        End Set
    End Property
    Public Property ActualPaxNb() As Integer
        Get
            Return pPaxList.Count
        End Get
        Set(ByVal NewPaxNb As Integer)
            ' The whole list is replaced with that many Adult passengers through UpdatePax. A
            ' number above MaxPax throws.
            UpdatePax(NewPaxNb)
        End Set
    End Property
    ''' <summary>
    ''' This is the internal list itself. Adding or removing through it changes neither WeightKg nor
    ''' PaxNbChanged.
    ''' </summary>
    Public ReadOnly Property PaxList() As List(Of clsAcftPax)
        Get
            Return pPaxList
        End Get
    End Property
    Public Property ActualCrewNb() As Integer
        Get
            Return pCrewList.Count
        End Get
        Set(ByVal NewActualCrewNb As Integer)
            ' The crew members are appended to the existing list rather than replacing it. Setting
            ' 2 when one crew member is aboard gives 3, if MaxCrew allows it.
            AddCrew(NewActualCrewNb)
        End Set
    End Property
    Public Property CrewId() As Integer
        Get
            Return pCrewId
        End Get
        Set(ByVal value As Integer)
            pCrewId = value
        End Set
    End Property
    Public Property RaisePaxNbChangedEvent() As Boolean
        Get
            Return pRaisePaxNbChangedEvent
        End Get
        Set(ByVal value As Boolean)
            pRaisePaxNbChangedEvent = value
        End Set
    End Property
    Public Property RaiseWeightChangedEvent() As Boolean
        Get
            Return pRaiseWeightChangedEvent
        End Get
        Set(ByVal value As Boolean)
            pRaiseWeightChangedEvent = value
        End Set
    End Property
    Public ReadOnly Property CrewList() As List(Of clsAcftCrew)
        Get
            Return pCrewList
        End Get
    End Property
#End Region

    Public ReadOnly Property AdultPax() As Integer
        Get
            Return GetAdultPax()
        End Get
    End Property
    Public ReadOnly Property MalePax() As Integer
        Get
            Return GetMalePax()
        End Get
    End Property
    Public ReadOnly Property FemalePax() As Integer
        Get
            Return GetFemalePax()
        End Get
    End Property
    Public ReadOnly Property ChildrenPax() As Integer
        Get
            Return GetChildrenPax()
        End Get
    End Property
    Public ReadOnly Property InfantsPax() As Integer
        Get
            Return GetInfantsPax()
        End Get
    End Property
    Public Property PaxPriority() As String
        Get
            Return pPaxPriority
        End Get
        Set(ByVal value As String)
            pPaxPriority = value
        End Set
    End Property
#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal Id As Integer, ByVal StationName As String, ByVal DistFromDatumCm As Double, ByVal Type As AcftstationType)
        Me.Id = Id
        Me.StationName = StationName
        Me.DistFromDatumCm = DistFromDatumCm
        Me.Type = Type
    End Sub
    Public Sub New(ByVal Id As Integer, ByVal StationName As String, ByVal DistFromDatumCm As Double, ByVal Type As AcftstationType, ByVal MaxPax As Integer, ByVal PaxPriority As String)
        Me.New(Id, StationName, DistFromDatumCm, Type)
        Me.MaxPax = MaxPax
        ' The capacity weight is MaxPax times the weight of a newly made Adult passenger. For
        ' example, MaxPax 4 gives four adult weights.
        Me.MaxWeightKg = MaxPax * New clsAcftPax(PersonType.Adult).Weight
        Me.PaxPriority = PaxPriority
    End Sub
    Public Sub New(ByVal Id As Integer, ByVal StationName As String, ByVal DistFromDatumCm As Double, ByVal Type As AcftstationType, ByVal WeightKg As Double, ByVal MaxWeightKg As Double)
        Me.New(Id, StationName, DistFromDatumCm, Type)
        ' Weight is set after the chained constructor has set the distance, so the moment is
        ' computed correctly.
        Me.WeightKg = WeightKg
        Me.MaxWeightKg = MaxWeightKg
    End Sub
#End Region
#Region "Functions"
    Public Function PaxNb() As Integer
        Try
            Return pPaxList.Count

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function


#End Region

#Region "Methods"
    ''' <summary>
    ''' Only the most recently added passenger is removed, and its weight is subtracted. With an
    ''' empty list nothing changes and no event fires.
    ''' </summary>
    Public Sub RemovePax(ByVal NbOfPax As Integer)

        Try
            Dim LastAddedPax As clsAcftPax
            ' This stops the setter's WeightChanged event so listeners see only PaxNbChanged.
            ' Finally then sets the flag to True even if the caller had turned it off.
            RaiseWeightChangedEvent = False
            If pPaxList.Count > 0 Then
                LastAddedPax = pPaxList(pPaxList.Count - 1)
                pPaxList.RemoveAt(pPaxList.Count - 1)

                WeightKg = WeightKg - LastAddedPax.Weight
                If RaisePaxNbChangedEvent Then
                    RaiseEvent PaxNbChanged()
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            RaiseWeightChangedEvent = True
        End Try

    End Sub
    ''' <summary>
    ''' No flag is suppressed here, so each removal raises WeightChanged through the setter. No
    ''' crew-count event exists.
    ''' </summary>
    Public Sub RemoveCrew(ByVal NbOfCrew As Integer)
        Dim LastAddedPax As clsAcftCrew
        Try
            If pCrewList.Count > 0 Then
                LastAddedPax = pCrewList(pCrewList.Count - 1)
                pCrewList.RemoveAt(pCrewList.Count - 1)
                WeightKg = WeightKg - LastAddedPax.Weight
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' This zeroes the entire station weight, including passengers, crew and any weight added
    ''' through AddWeight.
    ''' </summary>
    Public Sub ClearWeight()
        Try
            WeightKg = 0
            If RaiseWeightChangedEvent Then
                RaiseEvent WeightChanged()
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Sub ClearPax()
        Try
            pPaxList.Clear()
            ' The flag is turned off after the list is cleared, so ClearWeight's events are
            ' silenced and only PaxNbChanged reaches listeners.
            RaiseWeightChangedEvent = False
            ClearWeight()
            If RaisePaxNbChangedEvent Then
                RaiseEvent PaxNbChanged()
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            RaiseWeightChangedEvent = True
        End Try
    End Sub

    Public Sub ClearCrew()
        Try
            pCrewList.Clear()
            ' ClearWeight also drops the passenger weight from WeightKg, although pPaxList keeps
            ' its entries.
            ClearWeight()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' AddWeight adds a relative amount, for example 100 + 25 gives 125. UpdateWeight below
    ''' replaces the total outright.
    ''' </summary>
    Public Sub AddWeight(ByVal Weight As Double)
        Try
            WeightKg = WeightKg + Weight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Sub UpdateWeight(ByVal Weight As Double)
        Try
            WeightKg = Weight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Passengers added through this overload are all typed Adult.
    ''' </summary>
    Public Sub UpdatePax(ByVal TotalNbOfPax As Integer)
        Try

            UpdatePax(TotalNbOfPax, PersonType.Adult)


        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Crew added through this overload get the role Other.
    ''' </summary>
    Public Sub AddCrew(ByVal NbOfCrew As Integer)
        Try
            AddCrew(NbOfCrew, AcftCrewRole.Other)


        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Sub UpdatePax(ByVal TotalNbOfPax As Integer, ByVal Type As PersonType)
        Dim Pax As clsAcftPax

        Try
            RaiseWeightChangedEvent = False
            ' The limit is checked against the new total, not the current count plus the new
            ' number, because the list is replaced.
            If TotalNbOfPax <= pMaxPax Then
                ' Only the old passengers' weights are subtracted, so other load stays. Example
                ' with 80-kg passengers: 250 kg with one passenger falls to 170, and asking for 2
                ' brings it to 330.
                For Each OldPax In pPaxList
                    WeightKg = WeightKg - OldPax.Weight
                Next
                pPaxList.Clear()
                If TotalNbOfPax = 0 Then
                    ' The zero case sets the whole station weight to 0, dropping crew and other
                    ' weight that the nonzero path keeps. A negative total skips both the loop and
                    ' this reset.
                    WeightKg = 0
                Else
                    For i = 1 To TotalNbOfPax

                        Pax = New clsAcftPax(Type)
                        pPaxList.Add(Pax)
                        WeightKg = WeightKg + Pax.Weight

                    Next
                End If


                If RaisePaxNbChangedEvent Then
                    RaiseEvent PaxNbChanged()
                End If
            Else
                ' The catch below wraps this exception, so callers see the message inside the
                ' ToString text of a new Exception.
                Throw New Exception("Station full. You cannot add passengers to this station.")
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            RaiseWeightChangedEvent = True
        End Try
    End Sub

    ''' <summary>
    ''' Infants are only stored as a count, with no list entries and no weight. For other types, up
    ''' to Number passengers still typed Adult are retyped in list order; five adults with (Female,
    ''' 2) leave three adults. WeightKg is not recalculated.
    ''' </summary>
    Public Sub SetPaxCategory(ByVal Type As PersonType, ByVal Number As Integer)
        Dim NumberOfTheType As Integer

        Try
            If Type = PersonType.Infant Then
                pInfantsPax = Number
            Else
                NumberOfTheType = Number
                If ActualPaxNb > 0 AndAlso PaxList.Count > 0 Then
                    For Each Pax In PaxList
                        If NumberOfTheType > 0 AndAlso Pax.Type = PersonType.Adult Then
                            Pax.Type = Type
                            NumberOfTheType -= 1
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Public Sub AddCrew(ByVal NbOfCrew As Integer, ByVal Role As AcftCrewRole)
        Dim Crew As clsAcftCrew
        Try
            ' The existing crew count is added to the request, because crew are appended. With
            ' MaxCrew 2 and one aboard, asking for 2 throws and nothing is added.
            If pCrewList.Count + NbOfCrew <= pMaxCrew Then
                For i = 1 To NbOfCrew

                    Crew = New clsAcftCrew(Role)
                    pCrewList.Add(Crew)
                    WeightKg = WeightKg + Crew.Weight

                Next
            Else
                Throw New Exception("Station full. You cannot add crew to this station.")
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Private Function GetAdultPax() As Integer
        Try
            Return GetPax(PersonType.Adult)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Private Function GetMalePax() As Integer
        Try
            Return GetPax(PersonType.Male)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Private Function GetFemalePax() As Integer
        Try
            Return GetPax(PersonType.Female)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Private Function GetChildrenPax() As Integer
        Try
            Return GetPax(PersonType.Child)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Private Function GetInfantsPax() As Integer
        Try
            Return GetPax(PersonType.Infant)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Non-infant counts come from each passenger's current Type. After SetPaxCategory(Male, 2) on
    ''' five adults, AdultPax is 3 and MalePax is 2.
    ''' </summary>
    Private Function GetPax(ByVal Type As PersonType) As Integer
        Dim PaxNb As Integer

        Try
            If Type = PersonType.Infant Then
                PaxNb = pInfantsPax
            Else
                If PaxList IsNot Nothing Then
                    For Each Pax In PaxList
                        If Pax.Type = Type Then
                            PaxNb = PaxNb + 1
                        End If
                    Next
                End If
            End If
            Return PaxNb
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
#End Region
End Class
