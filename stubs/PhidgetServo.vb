' Stand-in for the Phidget servo board (a device that this machine does not have). It holds
' the positions of its motors for as long as the application runs, as the board would.
Namespace PHIDGET

    Public Interface PhidgetServo
        Sub Open(ByVal exclusive As Boolean, ByVal serialNumber As Integer)
        Property MotorPosition(ByVal index As Integer) As Double
    End Interface

    Public Class PhidgetServoClass
        Implements PhidgetServo

        Private Shared positions(3) As Double

        Public Sub Open(ByVal exclusive As Boolean, ByVal serialNumber As Integer) Implements PhidgetServo.Open
        End Sub

        Public Property MotorPosition(ByVal index As Integer) As Double Implements PhidgetServo.MotorPosition
            Get
                Return positions(index)
            End Get
            Set(ByVal value As Double)
                positions(index) = value
            End Set
        End Property

    End Class

End Namespace
