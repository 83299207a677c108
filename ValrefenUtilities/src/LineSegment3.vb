
''' <summary>
''' Represents a line segment defined by two points.
''' </summary>
Public Class LineSegment3

	Public Property P1 As Vector3
	Public Property P2 As Vector3

	''' <summary>
	''' Leaves P1 and P2 at their type's default until assigned.
	''' </summary>
	Public Sub New()
	End Sub

	Public Sub New(p1 As Vector3, p2 As Vector3)
		Me.P1 = p1
		Me.P2 = p2
	End Sub

End Class
