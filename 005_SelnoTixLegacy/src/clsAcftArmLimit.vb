''' <summary>
''' Holds one weight with its minimum and maximum arm as plain values. It also exposes rounded
''' copies for display: arms to two decimals and weight to a whole number.
''' </summary>
Public Class clsAcftArmLimit

  Private pWeight As Double
  Public Property MinArm() As Double
    Get
      Return pMinArm
    End Get
    Set(ByVal Value As Double)
      pMinArm = Value
    End Set
  End Property
  Public ReadOnly Property UI_MinArm() As Double
    Get
      Return Math.Round(pMinArm, 2)
    End Get
  End Property
  Private pMinArm As Double
  Public Property MaxArm() As Double
    Get
      Return pMaxArm
    End Get
    Set(ByVal Value As Double)
      pMaxArm = Value
    End Set
  End Property
  Public ReadOnly Property UI_MaxArm() As Double
    Get
      Return Math.Round(pMaxArm, 2)
    End Get
  End Property
  Private pMaxArm As Double

  Public Property Weight() As Double
    Get
      Return pWeight
    End Get
    Set(ByVal Value As Double)
      pWeight = Value
    End Set
  End Property
  Public ReadOnly Property UI_Weight() As Integer
    Get
      ' Math.Round rounds halves to even by default, so 1500.5 gives 1500 and 1501.5 gives 1502.
      ' CInt then converts the result to Integer.
      UI_Weight = CInt(Math.Round(pWeight, 0))
    End Get
  End Property

  Public Sub New()

  End Sub

  Public Sub New(ByVal Weight As Double, ByVal MinArm As Double, ByVal MaxArm As Double)
    Me.New()
    Me.Weight = Weight
    Me.MinArm = MinArm
    Me.MaxArm = MaxArm
  End Sub

End Class
