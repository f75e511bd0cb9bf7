''' <summary>
''' Holds one arm and weight pair as plain settable values; the two-argument constructor chains to
''' the empty one, then assigns both.
''' </summary>
Public Class clsAcftArm
	Private _Arm As Double
	Private _Weight As Double

	Public Property Arm() As Double
		Get
			Return _Arm
		End Get
		Set(ByVal value As Double)
			_Arm = value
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

	Public Sub New(Arm As Double, Weight As Double)
		Me.New
		Me.Arm = Arm
		Me.Weight = Weight
	End Sub
End Class
