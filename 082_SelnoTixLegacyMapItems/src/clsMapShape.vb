' Holds a map shape as an ordered list of geographic positions, with line and fill colours, an
' item type, a free-text subtype, a label and a datum number. The constructors chain so that each
' instance starts with its own empty Positions list.
Imports SelnoTix.Legacy.ASGeometry
Imports SelnoTix.Legacy.Navigation

Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class clsMapShape
	Dim pFillColor As Color
	Dim pPositions As List(Of clsPosition)
	Dim pLabelText As String = ""
	Dim pDatum As Integer = 0

	Public Property Type As MapItemType

	Public Property SubType As String = ""

	Public Property LineColor As Color

	Public Property FillColor As Color
		Set(value As Color)
			pFillColor = value
		End Set
		Get
			Return pFillColor
		End Get
	End Property


    ''' <summary>
    ''' The setter stores the caller's list itself, so later changes made through either reference
    ''' are shared.
    ''' </summary>
    Public Property Positions As List(Of clsPosition)
        Set(value As List(Of clsPosition))
            pPositions = value
        End Set
        Get
            Return pPositions
        End Get
    End Property

    Public Property LabelText As String
        Set(value As String)
            pLabelText = value
        End Set
        Get
            Return pLabelText
        End Get
    End Property

    Public Property Datum As Integer
        Set(value As Integer)
            pDatum = value
        End Set
        Get
            Return pDatum
        End Get
    End Property

    Public Sub New()
        pPositions = New List(Of clsPosition)
    End Sub

    Public Sub New(ByVal Type As MapItemType)
        Me.New()
        Me.Type = Type
    End Sub

    Public Sub New(ByVal Type As MapItemType, ByVal LineColor As Color, ByVal FillColor As Color)
        Me.New()
        Me.Type = Type
        Me.LineColor = LineColor
        Me.FillColor = FillColor
    End Sub

    Public Sub New(ByVal Type As MapItemType, ByVal Positions As List(Of clsPosition), ByVal LineColor As Color, ByVal FillColor As Color)
        Call Me.New(Type, LineColor, FillColor)

        ' AddRange copies the given list's elements into this shape's own list, but the
        ' clsPosition objects themselves are shared with the caller.
        Me.Positions.AddRange(Positions)

    End Sub

End Class
