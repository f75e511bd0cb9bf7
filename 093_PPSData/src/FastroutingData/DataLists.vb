' Serves as a process-wide registry of typed collections that the rest of the program reads and
' fills through Shared properties, with no instance state at all. Each property pairs a private
' Shared field with a getter that lazily creates an empty collection and a setter that swaps in
' the caller's reference. Data moves between callers in one of two ways. A caller can change the
' collection a getter returns, which every other reader sees at once, or it can replace the whole
' collection through the setter. No call order is required, since any getter may be read first,
' and the only bulk operation empties three SRS lists in place.
Imports SelnoTix.FileOutput.PDF
Imports SelnoTix.DB
Imports System
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.CommandHandling.ModelCommand.ASModelMessage
Imports ASInterfaces
Imports SelnoTix.Legacy.Enums
Imports PPSClasses_v_2_1.FlightData
Imports PPSClasses_v_2_1.Enums
Imports SelnoTix.Domain.OceanicTrackParser.Entities
Namespace FastroutingData
    ''' <summary>
    ''' Process-wide store of navigation and route collections, shared through Shared properties.
    ''' Every getter creates an empty collection on first read, so a reader never receives Nothing.
    ''' Every setter stores the given reference, so the caller and all later readers share one
    ''' instance and see each other's changes.
    ''' </summary>
    Public Class DataLists
        ''' <summary>
        ''' Backing fields start as Nothing; read them only through the properties, which create
        ''' them on demand.
        ''' </summary>
        Private Shared m_DepPoints As Hashtable
        ''' <summary>
        ''' Created independently of m_DepPoints, so unless a caller assigns the same table to both
        ''' properties, an entry added to one is absent from the other.
        ''' </summary>
        Private Shared m_ArrPoints As Hashtable
        Private Shared m_SIDList As List(Of clsSidData)
        Private Shared m_STARList As List(Of clsStarData)
        Private Shared m_UDWPList As List(Of clsMapItem)
        Private Shared m_TempUDWPList As List(Of clsMapItem)
        ''' <summary>
        ''' Holds the same element type as the NAT, RAD, AUSOTS and PACOTS SRS lists, but each of
        ''' those is a separate instance, so an item added here does not appear in any of them.
        ''' </summary>
        Private Shared m_SRSList As List(Of clsSRSData)
        Private Shared m_PriceCalcAptList As List(Of clsAPT)
        Private Shared m_UserAptList As List(Of clsMapItem)
        Private Shared m_AWYList As List(Of clsAirWay)
        Private Shared m_CRAMList As List(Of clsCRAMData)
        Private Shared m_DepDestNAVList As Dictionary(Of String, clsMapItem)
        Private Shared m_NATSRSList As List(Of clsSRSData)
        Private Shared m_AUSOTSSRSList As List(Of clsSRSData)
        Private Shared m_AUSOTSOppositeSRSList As List(Of clsSRSData)
        Private Shared m_PACOTSSRSList As List(Of clsSRSData)
        Private Shared m_PACOTSOppositeSRSList As List(Of clsSRSData)
        Private Shared m_NATList As List(Of clsNATData)
        Private Shared m_RADSRSList As List(Of clsSRSData)


        Private Shared m_NATOppositeList As List(Of clsNATData)
        Private Shared m_NATOppositeSRSList As List(Of clsMapItem)
        Private Shared m_AUSOTSList As List(Of clsAUSOTSData)
        Private Shared m_PACOTSList As List(Of PacotsTrack)
        Private Shared m_SIDSTARCSVList As List(Of clsSIDSTARClosure)
        ''' <summary>
        ''' Maps an Integer key to an Integer value. When TryGetValue misses, its out value is 0, so
        ''' a caller must use its Boolean result to tell a missing key from a stored 0.
        ''' </summary>
        Private Shared m_GridMoraList As Dictionary(Of Integer, Integer)
        Private Shared m_UserGraphics As List(Of clsUserGraphics)
        Private Shared m_EropsList As List(Of clsEropsData)
        Private Shared m_EropsRegions As List(Of Region)
        Private Shared m_VulcAreasList As List(Of clsVulcAshArea)

        ''' <summary>
        ''' Untyped Hashtable: keys and values are Object, so callers cast on read and a wrong type
        ''' shows up only at run time.
        ''' </summary>
        Public Shared Property DepPoints() As Hashtable
            Get
                ' Assigning Nothing through the setter is allowed. The next read then replaces it
                ' with a new empty table rather than returning Nothing.
                If m_DepPoints Is Nothing Then m_DepPoints = New Hashtable
                Return m_DepPoints
            End Get
            Set(ByVal value As Hashtable)
                ' Replaces the reference only. A list obtained before this call keeps its old
                ' contents and is no longer the one other readers see.
                m_DepPoints = value
            End Set
        End Property
        Public Shared Property ArrPoints() As Hashtable
            Get
                If m_ArrPoints Is Nothing Then m_ArrPoints = New Hashtable
                Return m_ArrPoints
            End Get
            Set(ByVal value As Hashtable)
                m_ArrPoints = value
            End Set
        End Property
        ''' <summary>
        ''' Typed counterpart to the Hashtable properties: adding an item of the wrong type fails at
        ''' compile time rather than on a later cast.
        ''' </summary>
        Public Shared Property SIDList() As List(Of clsSidData)
            Get
                If m_SIDList Is Nothing Then m_SIDList = New List(Of clsSidData)
                Return m_SIDList
            End Get
            Set(ByVal value As List(Of clsSidData))
                ' Example: after SIDList = myList and myList.Add(s), SIDList.Count is 1 because
                ' both names point at one list. After SIDList = Nothing, the next read creates a
                ' fresh list with Count 0, while myList still holds s.
                m_SIDList = value
            End Set
        End Property
        Public Shared Property STARList() As List(Of clsStarData)
            Get
                If m_STARList Is Nothing Then m_STARList = New List(Of clsStarData)
                Return m_STARList
            End Get
            Set(ByVal value As List(Of clsStarData))
                m_STARList = value
            End Set
        End Property
        Public Shared Property UDWPList() As List(Of clsMapItem)
            Get
                If m_UDWPList Is Nothing Then m_UDWPList = New List(Of clsMapItem)
                Return m_UDWPList
            End Get
            Set(ByVal value As List(Of clsMapItem))
                m_UDWPList = value
            End Set
        End Property
        ''' <summary>
        ''' Separate from UDWPList although both hold clsMapItem. Items appear in UDWPList only when
        ''' a caller copies or moves them there, and clearing or replacing one list leaves the other
        ''' untouched.
        ''' </summary>
        Public Shared Property TempUDWPList() As List(Of clsMapItem)
            Get
                If m_TempUDWPList Is Nothing Then m_TempUDWPList = New List(Of clsMapItem)
                Return m_TempUDWPList
            End Get
            Set(ByVal value As List(Of clsMapItem))
                m_TempUDWPList = value
            End Set
        End Property
        ''' <summary>
        ''' Holds clsAPT, whereas UserAptList below holds clsMapItem, so one list's instance cannot
        ''' be assigned to the other property.
        ''' </summary>
        Public Shared Property PriceCalcAptList() As List(Of clsAPT)
            Get
                If m_PriceCalcAptList Is Nothing Then m_PriceCalcAptList = New List(Of clsAPT)
                Return m_PriceCalcAptList
            End Get
            Set(ByVal value As List(Of clsAPT))
                m_PriceCalcAptList = value
            End Set
        End Property
        Public Shared Property UserAptList() As List(Of clsMapItem)
            Get
                If m_UserAptList Is Nothing Then m_UserAptList = New List(Of clsMapItem)
                Return m_UserAptList
            End Get
            Set(ByVal value As List(Of clsMapItem))
                m_UserAptList = value
            End Set
        End Property
        Public Shared Property AWYList() As List(Of clsAirWay)
            Get
                If m_AWYList Is Nothing Then m_AWYList = New List(Of clsAirWay)
                ' The live shared list is returned, so enumerating it with For Each while another
                ' caller adds or removes items throws InvalidOperationException.
                Return m_AWYList
            End Get
            Set(ByVal value As List(Of clsAirWay))
                m_AWYList = value
            End Set
        End Property
        Public Shared Property CRAMList() As List(Of clsCRAMData)
            Get
                If m_CRAMList Is Nothing Then m_CRAMList = New List(Of clsCRAMData)
                Return m_CRAMList
            End Get
            Set(ByVal value As List(Of clsCRAMData))
                m_CRAMList = value
            End Set
        End Property
        ''' <summary>
        ''' Keys use the default case-sensitive string comparer, and Add with an existing key
        ''' throws. Callers that may repeat a key must check first or use the indexer.
        ''' </summary>
        Public Shared Property DepDestNAVList() As Dictionary(Of String, clsMapItem)
            Get
                If m_DepDestNAVList Is Nothing Then m_DepDestNAVList = New Dictionary(Of String, clsMapItem)
                Return m_DepDestNAVList
            End Get
            Set(ByVal value As Dictionary(Of String, clsMapItem))
                ' A dictionary assigned here keeps the comparer it was built with. After such an
                ' assignment, keys may compare case-insensitively, unlike in a lazily created
                ' dictionary.
                m_DepDestNAVList = value
            End Set
        End Property
        Public Shared Property NATSRSList As List(Of clsSRSData)
            Get
                ' The block If form behaves exactly like the single-line checks above: the list is
                ' created once, and every later read returns that same instance until a setter
                ' replaces it.
                If m_NATSRSList Is Nothing Then
                    m_NATSRSList = New List(Of clsSRSData)
                End If

                Return m_NATSRSList
            End Get
            Set(value As List(Of clsSRSData))
                ' ClearNATSRS empties whichever list is stored here at the moment it runs, so a
                ' list assigned after a clear keeps its contents.
                m_NATSRSList = value
            End Set
        End Property
        Public Shared Property AUSOTSSRSList As List(Of clsSRSData)
            Get
                If m_AUSOTSSRSList Is Nothing Then
                    m_AUSOTSSRSList = New List(Of clsSRSData)
                End If
                Return m_AUSOTSSRSList
            End Get
            Set(value As List(Of clsSRSData))
                m_AUSOTSSRSList = value
            End Set
        End Property

        Public Shared Property AUSOTSOppositeSRSList As List(Of clsSRSData)
            Get
                If m_AUSOTSOppositeSRSList Is Nothing Then
                    m_AUSOTSOppositeSRSList = New List(Of clsSRSData)

                End If
                Return m_AUSOTSOppositeSRSList
            End Get
            Set(value As List(Of clsSRSData))
                m_AUSOTSOppositeSRSList = value
            End Set
        End Property
        Public Shared Property PACOTSSRSList As List(Of clsSRSData)
            Get
                If m_PACOTSSRSList Is Nothing Then
                    m_PACOTSSRSList = New List(Of clsSRSData)
                End If
                Return m_PACOTSSRSList
            End Get
            Set(value As List(Of clsSRSData))
                m_PACOTSSRSList = value
            End Set
        End Property
        Public Shared Property PACOTSOppositeSRSList As List(Of clsSRSData)
            Get
                If m_PACOTSOppositeSRSList Is Nothing Then
                    m_PACOTSOppositeSRSList = New List(Of clsSRSData)

                End If
                Return m_PACOTSOppositeSRSList
            End Get
            Set(value As List(Of clsSRSData))
                m_PACOTSOppositeSRSList = value
            End Set
        End Property

        Public Shared Property SRSList As List(Of clsSRSData)
            Get
                If m_SRSList Is Nothing Then
                    m_SRSList = New List(Of clsSRSData)

                End If
                Return m_SRSList
            End Get
            Set(value As List(Of clsSRSData))
                ' If the list assigned here is also held by another property, such as RADSRSList,
                ' both properties show the same items. ClearAllSRSLists then empties that one list
                ' twice, which leaves it just as empty.
                m_SRSList = value
            End Set
        End Property
        Public Shared Property NATList As List(Of clsNATData)
            Get
                If m_NATList Is Nothing Then
                    m_NATList = New List(Of clsNATData)
                End If
                Return m_NATList
            End Get
            Set(value As List(Of clsNATData))
                m_NATList = value
            End Set
        End Property
        ''' <summary>
        ''' Holds clsNATData like NATList, while NATOppositeSRSList below holds clsMapItem, so items
        ''' cannot pass between these two opposite lists without conversion.
        ''' </summary>
        Public Shared Property NATOppositeList As List(Of clsNATData)
            Get
                If m_NATOppositeList Is Nothing Then
                    m_NATOppositeList = New List(Of clsNATData)
                End If
                Return m_NATOppositeList
            End Get
            Set(value As List(Of clsNATData))
                m_NATOppositeList = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the other SRS lists, this one holds clsMapItem rather than clsSRSData. It is not
        ''' emptied by ClearAllSRSLists.
        ''' </summary>
        Public Shared Property NATOppositeSRSList As List(Of clsMapItem)
            Get
                If m_NATOppositeSRSList Is Nothing Then
                    m_NATOppositeSRSList = New List(Of clsMapItem)
                End If
                Return m_NATOppositeSRSList
            End Get
            Set(value As List(Of clsMapItem))
                m_NATOppositeSRSList = value
            End Set
        End Property
        Public Shared Property AUSOTSList As List(Of clsAUSOTSData)
            Get
                If m_AUSOTSList Is Nothing Then
                    m_AUSOTSList = New List(Of clsAUSOTSData)
                End If
                Return m_AUSOTSList
            End Get
            Set(value As List(Of clsAUSOTSData))
                m_AUSOTSList = value
            End Set
        End Property

        ''' <summary>
        ''' Holds PacotsTrack, while AUSOTSList holds clsAUSOTSData, so the two track lists cannot
        ''' be handled as one list type.
        ''' </summary>
        Public Shared Property PACOTSList As List(Of PacotsTrack)
            Get
                If m_PACOTSList Is Nothing Then
                    m_PACOTSList = New List(Of PacotsTrack)
                End If
                Return m_PACOTSList
            End Get
            Set(value As List(Of PacotsTrack))
                m_PACOTSList = value
            End Set
        End Property

        ''' <summary>
        ''' Separate from SIDList and STARList and of a different element type, so adding entries
        ''' here does not change those lists.
        ''' </summary>
        Public Shared Property SIDSTARCSVList As List(Of clsSIDSTARClosure)
            Get
                If m_SIDSTARCSVList Is Nothing Then
                    m_SIDSTARCSVList = New List(Of clsSIDSTARClosure)
                End If
                Return m_SIDSTARCSVList
            End Get
            Set(value As List(Of clsSIDSTARClosure))
                m_SIDSTARCSVList = value
            End Set
        End Property


        ''' <summary>
        ''' The indexer throws KeyNotFoundException for a missing key, so readers should use
        ''' TryGetValue or ContainsKey.
        ''' </summary>
        Public Shared Property GridMoraList As Dictionary(Of Integer, Integer)
            Get
                If m_GridMoraList Is Nothing Then
                    m_GridMoraList = New Dictionary(Of Integer, Integer)
                End If
                Return m_GridMoraList
            End Get
            Set(value As Dictionary(Of Integer, Integer))
                m_GridMoraList = value
            End Set
        End Property

        Public Shared Property UserGraphics As List(Of clsUserGraphics)
            Get
                If m_UserGraphics Is Nothing Then
                    m_UserGraphics = New List(Of clsUserGraphics)
                End If
                Return m_UserGraphics
            End Get
            Set(value As List(Of clsUserGraphics))
                m_UserGraphics = value
            End Set
        End Property

        ''' <summary>
        ''' EropsList and EropsRegions are independent lists. Nothing here keeps their lengths or
        ''' order matched, so an index into one does not locate an item in the other.
        ''' </summary>
        Public Shared Property EropsList As List(Of clsEropsData)
            Get
                If m_EropsList Is Nothing Then
                    m_EropsList = New List(Of clsEropsData)
                End If
                Return m_EropsList
            End Get
            Set(value As List(Of clsEropsData))
                m_EropsList = value
            End Set
        End Property

        ''' <summary>
        ''' Region is a disposable System.Drawing type. Nothing in this class disposes the regions
        ''' when the list is replaced or cleared.
        ''' </summary>
        Public Shared Property EropsRegions As List(Of Region)
            Get
                If m_EropsRegions Is Nothing Then
                    m_EropsRegions = New List(Of Region)
                End If
                Return m_EropsRegions
            End Get
            Set(value As List(Of Region))
                m_EropsRegions = value
            End Set
        End Property

        Public Shared Property VulcAreasList As List(Of clsVulcAshArea)
            Get
                If m_VulcAreasList Is Nothing Then
                    m_VulcAreasList = New List(Of clsVulcAshArea)
                End If
                Return m_VulcAreasList
            End Get
            Set(value As List(Of clsVulcAshArea))
                m_VulcAreasList = value
            End Set
        End Property
        Public Shared Property RADSRSList As List(Of clsSRSData)
            Get
                If m_RADSRSList Is Nothing Then
                    m_RADSRSList = New List(Of clsSRSData)
                End If
                Return m_RADSRSList
            End Get
            Set(value As List(Of clsSRSData))
                m_RADSRSList = value
            End Set
        End Property

        ''' <summary>
        ''' Empties only SRSList, RADSRSList and NATSRSList. The AUSOTS and PACOTS SRS lists, their
        ''' opposite lists and NATOppositeSRSList keep their contents.
        ''' </summary>
        Public Shared Sub ClearAllSRSLists()
            ' The order of these three calls does not matter, since each empties a different list.
            ' A list that was set to Nothing comes back as a new empty one, so the end state is
            ' three empty lists either way.
            Call ClearSRSList()
            Call ClearRADSRSList()
            Call ClearNATSRS()
        End Sub

        Private Shared Sub ClearNATSRS()
            ' Goes through the property, so an unset list is created first and clearing never
            ' fails on Nothing. Clear empties the shared instance in place, so every holder of a
            ' reference sees it empty.
            NATSRSList.Clear()
        End Sub

        ''' <summary>
        ''' Private, so in the shown code it runs only through ClearAllSRSLists. To clear RADSRSList
        ''' alone, a caller calls RADSRSList.Clear() directly.
        ''' </summary>
        Private Shared Sub ClearRADSRSList()
            RADSRSList.Clear()
        End Sub

        Private Shared Sub ClearSRSList()
            ' List.Clear keeps the list's capacity, so a large list emptied here still holds its
            ' internal array. Assigning a new list through the setter would let the old array go
            ' instead.
            SRSList.Clear()
        End Sub
    End Class
End Namespace
