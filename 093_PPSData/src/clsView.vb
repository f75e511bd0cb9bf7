' Holds one named set of map display switches, mostly booleans plus one string, and fills it
' either from built-in defaults or from an XML node. The XML constructor first runs the
' parameterless one, then Initialize reads the node's Name and Items children. Items goes to
' LoadItemsFromXML, which hands each child to SetValue. SetValue reads an item's Name and Value,
' turns the value into a boolean and assigns the property whose lowercased name matches, so
' anything the XML omits keeps its default. Every step rewraps errors in a plain Exception
' carrying the inner exception's text.
Option Strict On
Imports System.Xml


Public Class clsView

    ''' <summary>
    ''' Neither constructor assigns this, so it stays Nothing unless the XML supplies a Name element
    ''' or a caller sets the property.
    ''' </summary>
    Private _Name As String
    Private _DrawGreatCircle As Boolean
    Private _DrawChart As Boolean
    Private _DrawChartLine As Boolean
    Private _DrawEropsCircles As Boolean
    Private _DrawErops60 As Boolean
    Private _DrawErops120 As Boolean
    ''' <summary>
    ''' The three Etops switches, like DrawSIDSTAR, DrawRestrAreas and DrawVulcAshAreas, have no
    ''' entry in SetValue, so XML loading leaves them at their constructor defaults.
    ''' </summary>
    Private _DrawEtops0 As Boolean
    Private _DrawEtops1 As Boolean
    Private _DrawEtops2 As Boolean
    Private _DrawAPT As Boolean
    Private _DrawAirway As Boolean
    Private _DrawConnectingAirway As Boolean
    Private _DrawNDB As Boolean
    Private _DrawTerminalNDB As Boolean
    Private _DrawVOR As Boolean
    Private _DrawTerminalVOR As Boolean
    Private _DrawTACAN As Boolean
    Private _DrawMNPS As Boolean
    Private _DrawRVSM As Boolean
    Private _DrawUDWP As Boolean
    Private _DrawAWYFix As Boolean
    Private _DrawSRS As Boolean
    Private _DrawConnectingSRS As Boolean
    Private _DrawCDR As Boolean
    Private _DrawSIDSTAR As Boolean
    Private _LoadGRIDMora As Boolean
    Private _DrawFIR As Boolean
    Private _DrawRestrAreas As Boolean
    ''' <summary>
    ''' The one non-boolean switch; after the constructor sets it, only the property setter changes
    ''' it.
    ''' </summary>
    Private _DrawRestrAreaTypes As String
    Private _DrawVulcAshAreas As Boolean
    Private _LoadNAT As Boolean
    Private _DrawDepPoints As Boolean
    Private _DrawArrPoints As Boolean
    Private _DrawRouteLine As Boolean
    Private _DrawPAXInfo As Boolean
    Private _DrawWind As Boolean
    Private _DrawRouteLabels As Boolean

    Public Property Name As String
        Get
            Return Me._Name
        End Get
        Set(ByVal Value As String)
            Me._Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Each property below only stores and returns its backing field, with no validation or change
    ''' notification.
    ''' </summary>
    Public Property DrawGreatCircle As Boolean

        Get
            Return Me._DrawGreatCircle
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawGreatCircle = Value
        End Set
    End Property
    Public Property DrawChart As Boolean
        Get
            Return Me._DrawChart
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawChart = Value
        End Set
    End Property
    Public Property DrawChartLine As Boolean
        Get
            Return Me._DrawChartLine
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawChartLine = Value
        End Set
    End Property
    Public Property DrawEropsCircles As Boolean
        Get
            Return Me._DrawEropsCircles
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawEropsCircles = Value
        End Set
    End Property
    Public Property DrawErops60 As Boolean
        Get
            Return Me._DrawErops60
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawErops60 = Value
        End Set
    End Property
    Public Property DrawErops120 As Boolean
        Get
            Return Me._DrawErops120
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawErops120 = Value
        End Set
    End Property
    Public Property DrawEtops0 As Boolean
        Get
            Return Me._DrawEtops0
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawEtops0 = Value
        End Set
    End Property
    Public Property DrawEtops1 As Boolean
        Get
            Return Me._DrawEtops1
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawEtops1 = Value
        End Set
    End Property
    Public Property DrawEtops2 As Boolean
        Get
            Return Me._DrawEtops2
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawEtops2 = Value
        End Set
    End Property
    Public Property DrawAPT As Boolean
        Get
            Return Me._DrawAPT
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawAPT = Value
        End Set
    End Property
    Public Property DrawAirway As Boolean
        Get
            Return Me._DrawAirway
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawAirway = Value
        End Set
    End Property
    Public Property DrawConnectingAirway As Boolean
        Get
            Return Me._DrawConnectingAirway
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawConnectingAirway = Value
        End Set
    End Property
    Public Property DrawNDB As Boolean
        Get
            Return Me._DrawNDB
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawNDB = Value
        End Set
    End Property
    Public Property DrawTerminalNDB As Boolean
        Get
            Return Me._DrawTerminalNDB
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawTerminalNDB = Value
        End Set
    End Property
    Public Property DrawVOR As Boolean
        Get
            Return Me._DrawVOR
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawVOR = Value
        End Set
    End Property
    Public Property DrawTerminalVOR As Boolean
        Get
            Return Me._DrawTerminalVOR
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawTerminalVOR = Value
        End Set
    End Property
    Public Property DrawTACAN As Boolean
        Get
            Return Me._DrawTACAN
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawTACAN = Value
        End Set
    End Property
    Public Property DrawMNPS As Boolean
        Get
            Return Me._DrawMNPS
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawMNPS = Value
        End Set
    End Property
    Public Property DrawRVSM As Boolean
        Get
            Return Me._DrawRVSM
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawRVSM = Value
        End Set
    End Property
    Public Property DrawUDWP As Boolean
        Get
            Return Me._DrawUDWP
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawUDWP = Value
        End Set
    End Property
    Public Property DrawAWYFix As Boolean
        Get
            Return Me._DrawAWYFix
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawAWYFix = Value
        End Set
    End Property
    Public Property DrawSRS As Boolean
        Get
            Return Me._DrawSRS
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawSRS = Value
        End Set
    End Property
    Public Property DrawConnectingSRS As Boolean
        Get
            Return Me._DrawConnectingSRS
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawConnectingSRS = Value
        End Set
    End Property
    Public Property DrawCDR As Boolean
        Get
            Return Me._DrawCDR
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawCDR = Value
        End Set
    End Property
    Public Property DrawSIDSTAR As Boolean
        Get
            Return Me._DrawSIDSTAR
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawSIDSTAR = Value
        End Set
    End Property
    Public Property LoadGRIDMora As Boolean
        Get
            Return Me._LoadGRIDMora
        End Get
        Set(ByVal Value As Boolean)
            Me._LoadGRIDMora = Value
        End Set
    End Property
    Public Property DrawFIR As Boolean
        Get
            Return Me._DrawFIR
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawFIR = Value
        End Set
    End Property
    Public Property DrawRestrAreas As Boolean
        Get
            Return Me._DrawRestrAreas
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawRestrAreas = Value
        End Set
    End Property
    Public Property DrawRestrAreaTypes As String
        Get
            Return Me._DrawRestrAreaTypes
        End Get
        Set(ByVal Value As String)
            Me._DrawRestrAreaTypes = Value
        End Set
    End Property
    Public Property DrawVulcAshAreas As Boolean
        Get
            Return Me._DrawVulcAshAreas
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawVulcAshAreas = Value
        End Set
    End Property
    Public Property LoadNAT As Boolean
        Get
            Return Me._LoadNAT
        End Get
        Set(ByVal Value As Boolean)
            Me._LoadNAT = Value
        End Set
    End Property
    Public Property DrawDepPoints As Boolean
        Get
            Return Me._DrawDepPoints
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawDepPoints = Value
        End Set
    End Property
    Public Property DrawArrPoints As Boolean
        Get
            Return Me._DrawArrPoints
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawArrPoints = Value
        End Set
    End Property
    Public Property DrawRouteLine As Boolean
        Get
            Return Me._DrawRouteLine
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawRouteLine = Value
        End Set
    End Property
    Public Property DrawPAXInfo As Boolean
        Get
            Return Me._DrawPAXInfo
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawPAXInfo = Value
        End Set
    End Property
    Public Property DrawWind As Boolean
        Get
            Return Me._DrawWind
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawWind = Value
        End Set
    End Property
    Public Property DrawRouteLabels As Boolean
        Get
            Return Me._DrawRouteLabels
        End Get
        Set(ByVal Value As Boolean)
            Me._DrawRouteLabels = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the starting state for every instance: most switches start True, and only
    ''' DrawEropsCircles, DrawTerminalNDB, DrawTerminalVOR, LoadGRIDMora, DrawFIR, DrawRestrAreas,
    ''' DrawVulcAshAreas, DrawPAXInfo and DrawWind start False.
    ''' </summary>
    Public Sub New()

        Me.DrawGreatCircle = True
        Me.DrawChart = True
        Me.DrawChartLine = True
        Me.DrawEropsCircles = False
        Me.DrawErops60 = True
        Me.DrawErops120 = True
        Me.DrawEtops0 = True
        Me.DrawEtops1 = True
        Me.DrawEtops2 = True
        Me.DrawAPT = True
        Me.DrawAirway = True
        Me.DrawConnectingAirway = True
        Me.DrawNDB = True
        Me.DrawTerminalNDB = False
        Me.DrawVOR = True
        Me.DrawTerminalVOR = False
        Me.DrawTACAN = True
        Me.DrawMNPS = True
        Me.DrawRVSM = True
        Me.DrawUDWP = True
        Me.DrawAWYFix = True
        Me.DrawSRS = True
        Me.DrawConnectingSRS = True
        Me.DrawCDR = True
        Me.DrawSIDSTAR = True
        Me.LoadGRIDMora = False
        Me.DrawFIR = False
        Me.DrawRestrAreas = False
        ' SetValue never replaces this string, so every instance, including XML-loaded ones,
        ' carries it unless a caller sets the property.
        Me.DrawRestrAreaTypes = "ACDMPRTWU"
        Me.DrawVulcAshAreas = False
        Me.LoadNAT = True
        Me.DrawDepPoints = True
        Me.DrawArrPoints = True
        Me.DrawRouteLine = True
        Me.DrawPAXInfo = False
        Me.DrawWind = False
        Me.DrawRouteLabels = True
    End Sub
    ''' <summary>
    ''' Builds a view from XML on top of the defaults, so XML values overwrite defaults rather than
    ''' the reverse.
    ''' </summary>
    Public Sub New(ByVal XN As XmlNode)
        ' Visual Basic requires a chained constructor call to be the first statement, which is
        ' also what makes the defaults land before the XML.
        Me.New()
        Me.Initialize(XN)
    End Sub
    ''' <summary>
    ''' Public, so it can also be called again on an existing instance; it only overwrites what the
    ''' node names and leaves other values as they were. Children other than Name and Items are
    ''' ignored, and element names are matched case-sensitively here, unlike item names in SetValue.
    ''' </summary>
    Public Sub Initialize(ByVal XN As XmlNode)
        Try
            Dim XNS As XmlNode
            Dim i As Integer
            ' ChildNodes is walked by index, and a node with no children leaves the object
            ' unchanged. A Nothing node fails at the Count access and surfaces through the catch
            ' below.
            For i = 0 To XN.ChildNodes.Count - 1
                XNS = XN.ChildNodes(i)
                If Not XNS Is Nothing Then
                    Select Case XNS.Name
                        Case "Name"
                            ' Surrounding whitespace is trimmed; if Name appears twice, the later
                            ' one wins.
                            Me.Name = XNS.InnerText.Trim
                        Case "Items"
                            Me.LoadItemsFromXML(XNS)
                    End Select
                End If
            Next
        Catch ex As Exception
            ' Rewrapping turns any failure into a plain Exception whose message is the inner
            ' exception's full text, stack trace included. Because the methods called from here do
            ' the same, a failure in SetValue arrives with nested messages.
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Each child of the Items node counts as one item, whatever its element name. Order only
    ''' matters when two items set the same property, in which case the later one wins.
    ''' </summary>
    Private Sub LoadItemsFromXML(ByVal XN As XmlNode)
        Try
            Dim XNS As XmlNode
            Dim i As Integer
            For i = 0 To XN.ChildNodes.Count - 1
                XNS = XN.ChildNodes(i)
                If Not XNS Is Nothing Then
                    Me.SetValue(XNS)
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Expects an item with Name and Value children. Both are found by scanning the children, so
    ''' their order inside the item does not matter, and a repeated child overrides the earlier one.
    ''' </summary>
    Private Sub SetValue(ByVal XN As XmlNode)
        Try
            Dim XNS As XmlNode
            Dim i As Integer
            ' Name starts as Nothing, so an item without a Name child makes the Name.ToLower call
            ' below throw, which the catch rewraps.
            Dim Name As String
            Dim Value As String
            ' YN defaults to False, so an item that has a Name but no Value child switches that
            ' property off.
            Dim YN As Boolean

            For i = 0 To XN.ChildNodes.Count - 1
                XNS = XN.ChildNodes(i)
                If Not XNS Is Nothing Then
                    Select Case XNS.Name
                        Case "Name"
                            Name = XNS.InnerText.Trim
                        Case "Value"
                            ' Only the exact text false, after trimming and lowering, gives False:
                            ' " FALSE " gives False, while "no", "0" or an empty Value all give
                            ' True.
                            Value = XNS.InnerText.Trim.ToLower
                            If Value = "false" Then
                                YN = False
                            Else
                                YN = True
                            End If
                    End Select
                End If
            Next

            ' The item name is compared lowercased, so DRAWWIND and DrawWind both reach DrawWind.
            ' A name with no Case here, such as a misspelling, is ignored without error.
            Select Case Name.ToLower
                Case "drawgreatcircle" : Me.DrawGreatCircle = YN
                Case "drawchart" : Me.DrawChart = YN
                Case "drawchartline" : Me.DrawChartLine = YN
                Case "draweropscircles" : Me.DrawEropsCircles = YN
                Case "drawerops60" : Me.DrawErops60 = YN
                Case "drawerops120" : Me.DrawErops120 = YN
                Case "drawapt" : Me.DrawAPT = YN
                Case "drawairway" : Me.DrawAirway = YN
                Case "drawconnectingairway" : Me.DrawConnectingAirway = YN
                Case "drawndb" : Me.DrawNDB = YN
                Case "drawterminalndb" : Me.DrawTerminalNDB = YN
                Case "drawvor" : Me.DrawVOR = YN
                Case "drawterminalvor" : Me.DrawTerminalVOR = YN
                Case "drawtacan" : Me.DrawTACAN = YN
                Case "drawmnps" : Me.DrawMNPS = YN
                Case "drawrvsm" : Me.DrawRVSM = YN
                Case "drawudwp" : Me.DrawUDWP = YN
                Case "drawawyfix" : Me.DrawAWYFix = YN
                Case "drawsrs" : Me.DrawSRS = YN
                Case "drawconnectingsrs" : Me.DrawConnectingSRS = YN
                Case "drawcdr" : Me.DrawCDR = YN
                Case "loadgridmora" : Me.LoadGRIDMora = YN
                Case "drawfir" : Me.DrawFIR = YN
                Case "loadnat" : Me.LoadNAT = YN
                Case "drawdeppoints" : Me.DrawDepPoints = YN
                Case "drawarrpoints" : Me.DrawArrPoints = YN
                Case "drawrouteline" : Me.DrawRouteLine = YN
                Case "drawpaxinfo" : Me.DrawPAXInfo = YN
                Case "drawwind" : Me.DrawWind = YN
                Case "drawroutelabels" : Me.DrawRouteLabels = YN
            End Select
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

End Class
