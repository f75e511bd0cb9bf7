''' <summary>
''' Stores a weight with a minimum and a maximum arm as plain settable values, with no check between
''' them, for instance that the minimum stays below the maximum. The three-argument constructor
''' chains to the empty one, then assigns the weight, the minimum and the maximum.
''' </summary>
Public Class clsAcftArmLimit
	Private _Weight As Double
	Private _MinArm As Double
	Private _MaxArm As Double

	Public Property MinArm() As Double
		Get
			Return _MinArm
		End Get
		Set(ByVal value As Double)
			_MinArm = value
		End Set
	End Property
	Public Property MaxArm() As Double
		Get
			Return _MaxArm
		End Get
		Set(ByVal value As Double)
			_MaxArm = value
		End Set
	End Property

	Public Property Weight() As Double
		Get
			Return _Weight
		End Get
		Set(ByVal value As Double)
			_Weight = value
		End Set
	End Property

	Public Sub New()

	End Sub

	Public Sub New(Weight As Double, MinArm As Double, MaxArm As Double)
		Me.New()
		Me.Weight = Weight
		Me.MinArm = MinArm
		Me.MaxArm = MaxArm
	End Sub

End Class
