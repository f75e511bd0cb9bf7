''' <summary>
''' Defines an aircraft station to hold pax's, cargo and fuel.
''' </summary>
''' <remarks></remarks>
Public Class clsAcftStation

#Region "Events"

    ''' <summary>
    ''' Event fire when the number of pax in a station changes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event PaxNbChanged()

    ''' <summary>
    ''' Event fire when the actual weight in a station changes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event WeightChanged()

    ''' <summary>
    ''' Event fire when the fuel in a station changes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event FuelChanged()

#End Region

#Region "Properties"

    ''' <summary>
    ''' Identifier.
    ''' </summary>
    ''' <remarks></remarks>
    Private pId As Integer

    ''' <summary>
    ''' Identifier.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Id() As Integer
        Get
            Return pId
        End Get
        Set(ByVal Value As Integer)
            pId = Value
        End Set
    End Property

    ''' <summary>
    ''' Station name.
    ''' </summary>
    ''' <remarks></remarks>
    Private pStationName As String

    ''' <summary>
    ''' Station name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StationName() As String
        Get
            Return pStationName
        End Get
        Set(ByVal Value As String)
            pStationName = Value
        End Set
    End Property

    ''' <summary>
    ''' The distance, in cm, from Thw Datum (reference Point).
    ''' </summary>
    ''' <remarks></remarks>
    Private pDistFromDatumCm As Double = 0.0

    ''' <summary>
    ''' The distance, in cm, from Thw Datum (reference Point).
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DistFromDatumCm() As Double
        Get
            Return pDistFromDatumCm
        End Get
        Set(ByVal Value As Double)
            pDistFromDatumCm = Value
            ' The moment is recomputed here and in the WeightKg setter, so it always equals
            ' distance times weight, whichever was set last. For example, 1200 cm × 424 kg gives
            ' 508800 kg·cm.
            pMomentKgCm = pDistFromDatumCm * pWeightKg
        End Set
    End Property

    ''' <summary>
    ''' Weight in Kgs.
    ''' </summary>
    ''' <remarks></remarks>
    Private pWeightKg As Double = 0.0

    ''' <summary>
    ''' Weight in Kgs.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property WeightKg() As Double
        Get
            Return pWeightKg
        End Get
        Set(ByVal Value As Double)
            pWeightKg = Value
            ' The moment must be updated before the event fires, so handlers read a MomentKgCm
            ' that matches the new weight.
            pMomentKgCm = pDistFromDatumCm * pWeightKg
            ' Batch operations switch this flag off so listeners never see the intermediate totals
            ' of a rebuild.
            If RaiseWeightChangedEvent Then
                RaiseEvent WeightChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maxumum weight in Kgs.
    ''' </summary>
    ''' <remarks></remarks>
    Private pMaxWeightKg As Double = 0.0

    ''' <summary>
    ''' Maxumum weight in Kgs.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MaxWeightKg() As Double
        Get
            Return pMaxWeightKg
        End Get
        Set(ByVal Value As Double)
            ' This value is only stored here; the class does not compare WeightKg against it.
            pMaxWeightKg = Value
        End Set
    End Property

    ''' <summary>
    ''' The station type.
    ''' </summary>
    ''' <remarks></remarks>
    Private pType As AcftstationType = AcftstationType.Fuel

    ''' <summary>
    ''' The station type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Type() As AcftstationType
        Get
            Return pType
        End Get
        Set(ByVal Value As AcftstationType)
            pType = Value
        End Set
    End Property

    ''' <summary>
    ''' Moment of the weight, relative to the Datum.
    ''' </summary>
    ''' <remarks></remarks>
    Private pMomentKgCm As Double = 0.0

    ''' <summary>
    ''' Moment of the weight, relative to the Datum.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property MomentKgCm() As Double
        Get
            Return pMomentKgCm
        End Get
    End Property

    ''' <summary>
    ''' Pax List
    ''' </summary>
    ''' <remarks></remarks>
    Private pPaxList As New List(Of clsAcftPax)

    ''' <summary>
    ''' Pax Max
    ''' </summary>
    ''' <remarks></remarks>
    Private pMaxPax As Integer

    ''' <summary>
    ''' Gets or sets the maximum number of pax this station can hold.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MaxPax() As Integer
        Get
            Return pMaxPax
        End Get
        Set(ByVal Value As Integer)
            pMaxPax = Value
        End Set
    End Property

    ''' <summary>
    ''' Pax Crew List
    ''' </summary>
    ''' <remarks></remarks>
    Private pCrewList As New List(Of clsAcftCrew)

    ''' <summary>
    ''' Pax Crew Max
    ''' </summary>
    ''' <remarks></remarks>
    Private pMaxCrew As Integer

    ''' <summary>
    ''' Gets or sets the maximum number of crew this station can hold.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MaxCrew() As Integer
        Get
            Return pMaxCrew
        End Get
        Set(ByVal Value As Integer)
            pMaxCrew = Value
        End Set
    End Property

    ''' <summary>
    ''' Crew identifier
    ''' </summary>
    ''' <remarks></remarks>
    Private pCrewId As Integer = 0

    ''' <summary>
    ''' Gets or sets values indicating if a PaxNbChangedEvent event should be raised or not.
    ''' </summary>
    ''' <remarks></remarks>
    Private pRaisePaxNbChangedEvent As Boolean = True

    ''' <summary>
    ''' Gets or sets values indicating if a WeightChangedEvent event should be raised or not.
    ''' </summary>
    ''' <remarks></remarks>
    Private pRaiseWeightChangedEvent As Boolean = True

    ''' <summary>
    ''' Returns the actual number of pax at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ActualPaxNb() As Integer
        Get
            ' The count comes from the list itself, so infants, which are kept only as a number,
            ' are not included.
            Return pPaxList.Count
        End Get
        Set(ByVal Value As Integer)
            ' This setter replaces the whole list with that many adults through UpdatePax; it does
            ' not add to the current list.
            UpdatePax(Value)
        End Set
    End Property

    ''' <summary>
    ''' Gets the List of pax at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PaxList() As List(Of clsAcftPax)
        Get
            ' Returns the internal list itself, not a copy. Adding or removing entries directly
            ' changes neither WeightKg nor the moment, and raises no event.
            Return pPaxList
        End Get
    End Property

    ''' <summary>
    ''' Returns the actual number of crew at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ActualCrewNb() As Integer
        Get
            Return pCrewList.Count
        End Get
        Set(ByVal Value As Integer)
            ' Unlike ActualPaxNb, this setter appends that many Other-role crew to the existing
            ' list. Setting 2 twice gives 4 crew when MaxCrew allows it.
            AddCrew(Value)
        End Set
    End Property

    ''' <summary>
    ''' Holds the unique identifier.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CrewId() As Integer
        Get
            Return pCrewId
        End Get
        Set(value As Integer)
            pCrewId = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets values indicating if a PaxNbChangedEvent event should be raised or not.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RaisePaxNbChangedEvent() As Boolean
        Get
            Return pRaisePaxNbChangedEvent
        End Get
        Set(ByVal Value As Boolean)
            pRaisePaxNbChangedEvent = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets values indicating if a WeightChangedEvent event should be raised or not.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RaiseWeightChangedEvent As Boolean
        Get
            Return pRaiseWeightChangedEvent
        End Get
        Set(ByVal Value As Boolean)
            pRaiseWeightChangedEvent = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the List of crew at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property CrewList() As List(Of clsAcftCrew)
        Get
            Return pCrewList
        End Get
    End Property

    ''' <summary>
    ''' Returns the actual number of adult passengers at this station.
    ''' Only adults should be displayed in the main screen!
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AdultPax() As Integer
        Get
            Return GetAdultPax()
        End Get
    End Property

    ''' <summary>
    ''' Returns the actual number of Male at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property MalePax() As Integer
        Get
            ' New passengers are typed Adult, not Male, so this stays 0 until SetPaxCategory
            ' assigns Male.
            Return GetMalePax()
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of female pax.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FemalePax() As Integer
        Get
            Return GetFemalePax()
        End Get
    End Property

    ''' <summary>
    ''' Returns the actual number of children pax at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ChildrenPax() As Integer
        Get
            Return GetChildrenPax()
        End Get
    End Property

    ''' <summary>
    ''' Returns the actual number of infants pax at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property InfantsPax() As Integer
        Get
            Return GetInfantsPax()
        End Get
    End Property

    ''' <summary>
    ''' Returns the priority status of the pax
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PaxPriority() As String
        Get
            Return pPaxPriority
        End Get
        Set(ByVal Value As String)
            pPaxPriority = Value
        End Set
    End Property
    ''' <summary>
    ''' Only stored and returned; nothing in this class reads it.
    ''' </summary>
    Private pPaxPriority As String = ""

    ''' <summary>
    ''' Infants are held only as this count and never appear in pPaxList. SetPaxCategory writes it
    ''' and GetPax reads it.
    ''' </summary>
    Private pInfantsPax As Integer

#End Region

    ''' <summary>
    ''' Instantiates am empty clsAcftStation object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Instantiates a clsAcftStation object.
    ''' </summary>
    ''' <param name="Id">The unique identifier of the station on the aircraft.</param>
    ''' <param name="StationName">The simple name of the station on the aircraft.</param>
    ''' <param name="DistFromDatumCm">The position of the station on the aircraft.</param>
    ''' <param name="Type">The type of station: doors, window, seats, fuel.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Id As Integer, ByVal StationName As String, ByVal DistFromDatumCm As Double, ByVal Type As AcftstationType)
        Me.Id = Id
        Me.StationName = StationName
        ' Setting the distance recomputes the moment. Weight is still 0 at this point, so the
        ' moment starts at 0.
        Me.DistFromDatumCm = DistFromDatumCm
        Me.Type = Type
    End Sub

    ''' <summary>
    ''' Instantiates a clsAcftStation object.
    ''' </summary>
    ''' <param name="Id">The unique identifier of the station on the aircraft.</param>
    ''' <param name="StationName">The simple name of the station on the aircraft.</param>
    ''' <param name="DistFromDatumCm">The position of the station on the aircraft.</param>
    ''' <param name="Type">The type of station: doors, window, seats, fuel.</param>
    ''' <param name="MaxPax">The maximum pax this station can hold.</param>
    ''' <param name="PaxPriority">Gives possible priority for safety reasons.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Id As Integer, ByVal StationName As String, ByVal DistFromDatumCm As Double, ByVal Type As AcftstationType, ByVal MaxPax As Integer, ByVal PaxPriority As String)
        Me.New(Id, StationName, DistFromDatumCm, Type)
        Me.MaxPax = MaxPax
        ' The maximum weight comes from the seat count, e.g. 6 seats × 212 = 1272. Whatever
        ' MaxWeightKg held before is overwritten.
        MaxWeightKg = MaxPax * New clsAcftPax(PersonType.Adult).Weight
        Me.PaxPriority = PaxPriority
    End Sub

    ''' <summary>
    ''' Instantiates a non standard cargo (not F15 modular) clsAcftStation object.
    ''' </summary>
    ''' <param name="Id">The unique identifier of the station on the aircraft.</param>
    ''' <param name="StationName">The simple name of the station on the aircraft.</param>
    ''' <param name="DistFromDatumCm">The position of the station on the aircraft.</param>
    ''' <param name="Type">The type of station: doors, window, seats, fuel.</param>
    ''' <param name="WeightKg">The default weight of the cargo at this station.</param>
    ''' <param name="MaxWeightKg">The maximum weight this station can hold.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Id As Integer, ByVal StationName As String, ByVal DistFromDatumCm As Double, ByVal Type As AcftstationType, ByVal WeightKg As Double, ByVal MaxWeightKg As Double)
        Me.New(Id, StationName, DistFromDatumCm, Type)
        ' The weight is set after the distance, so the moment uses both. WeightChanged fires here,
        ' but no handler can be attached to an object still being built.
        Me.WeightKg = WeightKg
        Me.MaxWeightKg = MaxWeightKg
    End Sub

    ''' <summary>
    ''' Returns the actual number of pax at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function PaxNb() As Integer
        Try
            Return pPaxList.Count
        Catch ex As Exception
            ' Every method here rethrows as a plain Exception whose message is the original
            ' ToString text. Callers can only catch Exception, never the original type.
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Removes the specified number of pax from the end of this station's list.
    ''' It does raise a PaxNbchanged event.
    ''' </summary>
    ''' <param name="NbOfPax">The number of pax to be removed from the lists.</param>
    ''' <remarks></remarks>
    Public Sub RemovePax(ByVal NbOfPax As Integer)
        Try
            ' Weight events are muted so that PaxNbChanged is the only notification. Finally sets
            ' the flag back to True in every case, even if it was False before the call.
            RaiseWeightChangedEvent = False
            ' On an empty list nothing changes and no event is raised.
            If pPaxList.Count > 0 Then
                ' The removed passenger's own weight is subtracted, so removing a child takes off
                ' 77, not 212.
                For I As Integer = 1 To Math.Min(NbOfPax, pPaxList.Count)
                    Dim Pax = pPaxList.Item(pPaxList.Count - 1)
                    pPaxList.RemoveAt(pPaxList.Count - 1)
                    WeightKg -= Pax.Weight
                Next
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
    ''' Removes the specified number of crew members from the end of this station's list.
    ''' </summary>
    ''' <param name="NbOfCrew">The number of crew to be removed from the lists.</param>
    ''' <remarks></remarks>
    Public Sub RemoveCrew(ByVal NbOfCrew As Integer)
        Try
            ' Unlike RemovePax, weight events stay enabled here, and crew have no count-changed
            ' event.
            If pCrewList.Count > 0 Then
                For I As Integer = 1 To Math.Min(NbOfCrew, pCrewList.Count)
                    Dim Crew = pCrewList.Item(pCrewList.Count - 1)
                    pCrewList.RemoveAt(pCrewList.Count - 1)
                    WeightKg -= Crew.Weight
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the WeightKg property to 0
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearWeight()
        Try
            pWeightKg = 0
            pMomentKgCm = 0
            If RaiseWeightChangedEvent Then
                RaiseEvent WeightChanged()
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clear Pax and Children Lists (does not clear Pax and children numbers).
    ''' It does raise a PaxNbchanged event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearPax()
        Try
            ' The flag is muted before the weights are taken off so WeightChanged stays silent,
            ' leaving PaxNbChanged as the one notification.
            RaiseWeightChangedEvent = False
            For Each Pax As clsAcftPax In pPaxList
                WeightKg -= Pax.Weight
            Next
            pPaxList.Clear()
            If RaisePaxNbChangedEvent Then
                RaiseEvent PaxNbChanged()
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            RaiseWeightChangedEvent = True
        End Try
    End Sub

    ''' <summary>
    ''' Clear Crew List (does not clear Crew numbers).
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearCrew()
        Try
            Dim CrewWeight As Double = 0
            For Each Crew As clsAcftCrew In pCrewList
                CrewWeight += Crew.Weight
            Next
            pCrewList.Clear()
            ' Weight events are not muted here, so WeightChanged can fire.
            WeightKg -= CrewWeight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the specified weight to this station
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddWeight(ByVal Weight As Double)
        Try
            ' Goes through the setter, so the moment is recomputed and WeightChanged fires when
            ' enabled.
            WeightKg += Weight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the specified weight to this station
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateWeight(ByVal Weight As Double)
        Try
            WeightKg = Weight
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the number of PAX in the specified station. 
    ''' First the station list is cleared, then one or more instances of clsAcftPax are added to the list until the number requested has been satisfied. 
    ''' It does raise a PaxNbchanged event.
    ''' </summary>
    ''' <param name="TotalNbOfPax">The Total Number of Pax (Adults + Children + Infants).</param>
    ''' <remarks></remarks>
    Public Sub UpdatePax(ByVal TotalNbOfPax As Integer)
        Try
            ' Every passenger starts as an adult; SetPaxCategory applies other categories
            ' afterwards.
            UpdatePax(TotalNbOfPax, PersonType.Adult)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the specified number of crew to this station. 
    ''' </summary>
    ''' <param name="NbOfCrew">The number of crew.</param>
    ''' <remarks></remarks>
    Public Sub AddCrew(ByVal NbOfCrew As Integer)
        Try
            AddCrew(NbOfCrew, AcftCrewRole.Other)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the passenger list as TotalNbOfPax new passengers of one type. Weight events are
    ''' muted for the whole rebuild and turned back on in Finally. At most one PaxNbChanged is
    ''' raised.
    ''' </summary>
    Public Sub UpdatePax(ByVal TotalNbOfPax As Integer, ByVal Type As PersonType)
        Dim Pax As clsAcftPax
        Dim I As Integer

        Try
            RaiseWeightChangedEvent = False ' ensure no event is raised
            ' The new total is checked on its own, not added to the current count, because the
            ' list is rebuilt. A total equal to MaxPax is allowed. With MaxPax 0, any positive
            ' total throws.
            If TotalNbOfPax <= pMaxPax Then
                ' Only the old passengers' weights are taken off, so other weight already on the
                ' station is kept.
                For Each Pax In pPaxList
                    WeightKg -= Pax.Weight
                Next
                pPaxList.Clear()

                ' Each passenger adds its own type weight, e.g. 3 adults add 3 × 212 = 636.
                ' For a zero or negative total the loop does not run, so the list ends empty.
                For I = 1 To TotalNbOfPax
                    Pax = New clsAcftPax(Type)
                    pPaxList.Add(Pax)
                    WeightKg += Pax.Weight
                Next
                If RaisePaxNbChangedEvent Then
                    RaiseEvent PaxNbChanged()
                End If
            Else
                ' This is thrown inside the Try, so it is caught below and wrapped. The message
                ' then appears inside the outer exception's text.
                Throw New Exception("Station full. You cannot add passengers to this station.")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            RaiseWeightChangedEvent = True
        End Try
    End Sub

    ''' <summary>
    ''' Infants are a stored count and change neither the list nor the weight. Any other type
    ''' converts up to Number of the remaining Adult entries, in list order. Entries already
    ''' converted are skipped, so a call for Child followed by one for Female splits the adults
    ''' without overlap.
    ''' </summary>
    Public Sub SetPaxCategory(ByVal Type As PersonType, ByVal Number As Integer)
        Try
            If Type = PersonType.Infant Then
                ' The count is replaced, not added to.
                pInfantsPax = Number
            Else
                Dim intNumber = Number

                ' If Number is larger than the number of adults left, every adult is converted and
                ' no error is raised.
                If ActualPaxNb > 0 AndAlso PaxList.Count > 0 Then
                    Dim WeightDelta As Double = 0
                    For Each Pax In PaxList
                        ' Changing Pax.Type also resets that passenger's Weight through the
                        ' clsPerson setter.
                        If intNumber > 0 AndAlso Pax.Type = PersonType.Adult Then
                            WeightDelta -= Pax.Weight
                            Pax.Type = Type
                            WeightDelta += Pax.Weight
                            intNumber -= 1
                        End If
                    Next
                    WeightKg += WeightDelta
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Adds the specified number of crew to this station. 
    ''' </summary>
    ''' <param name="NbOfCrew">The number of crew.</param>
    ''' <remarks></remarks>
    Public Sub AddCrew(ByVal NbOfCrew As Integer, ByVal Role As AcftCrewRole)
        Dim Crew As clsAcftCrew
        Dim I As Integer

        Try
            ' Crew are appended, so the limit applies to existing plus new crew. With 1 on board,
            ' 2 requested and MaxCrew 2, it throws and adds none.
            If pCrewList.Count + NbOfCrew <= pMaxCrew Then
                For I = 1 To NbOfCrew
                    ' Every crew member is adult-weighted, so each adds 212.
                    Crew = New clsAcftCrew(Role)
                    pCrewList.Add(Crew)
                    WeightKg += Crew.Weight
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

    ''' <summary>
    ''' Returns the actual number of Female at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetFemalePax() As Integer
        Try
            Return GetPax(PersonType.Female)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns the actual number of children pax at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetChildrenPax() As Integer
        Try
            Return GetPax(PersonType.Child)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns the actual number of infants pax at this station.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetInfantsPax() As Integer
        Try
            Return GetPax(PersonType.Infant)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Infants come from the stored count and all other types are counted in the list. An Adult
    ''' count includes only entries still typed Adult, so converted passengers are excluded.
    ''' </summary>
    Private Function GetPax(ByVal Type As PersonType) As Integer
        Dim lNbOfPax As Integer
        Try
            If Type = PersonType.Infant Then
                lNbOfPax = pInfantsPax
            Else
                If PaxList IsNot Nothing Then
                    For Each Person In PaxList
                        If Person.Type = Type Then
                            lNbOfPax += 1
                        End If
                    Next
                End If
            End If
            Return lNbOfPax
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

End Class
