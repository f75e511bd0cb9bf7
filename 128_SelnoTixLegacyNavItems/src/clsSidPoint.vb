' Holds one named point of a departure route with its position, FIR and number. Ui_Position gives
' the position as display text in aviation format.
Imports SelnoTix.Legacy.Navigation

Public Class clsSidPoint
    Public Property ID As String
    Public Property Position As clsPosition
    Public Property FIR As String
    Public Property NAVNumber As Integer
    Public ReadOnly Property Ui_Position() As String
        Get
            ' Position must be set before this is read, because the text comes from the position's
            ' own ToString.
            Return Position.ToString(clsPosition.PositionFormats.Aviation)
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(Id As String, Position As clsPosition, FIR As String)
        Call Me.New
        Me.ID = Id
        Me.Position = Position
        Me.FIR = FIR
    End Sub

    Public Function Clone() As clsSidPoint
        ' This is a shallow copy: the clone shares the same Position object.
        Return MemberwiseClone()
    End Function

End Class
