''' <summary>
''' Holds a three-axis count, spacing and start spacing for a rectangular layout, each serialized as
''' a data contract member; the copy constructor rebuilds all three vectors from a source, and
''' ToString joins them with semicolons.
''' </summary>
<PostSharp.Toolkit.Domain.NotifyPropertyChangedAttribute()>
<System.Runtime.Serialization.DataContract(Namespace:="")>
Public Class RectangularLayoutInfo

#Region " Fields "
	<System.Runtime.Serialization.DataMember()>
	Public Property Count() As New Vector3WithEvents

	<System.Runtime.Serialization.DataMember()>
	Public Property Spacing() As New Vector3WithEvents

	<System.Runtime.Serialization.DataMember()>
	Public Property StartSpacing() As New Vector3WithEvents
#End Region

#Region " Constructors "
	Public Sub New()
	End Sub

	''' <summary>
	''' Wraps each source vector in a new Vector3WithEvents, so the copy holds separate vector
	''' objects from the source; a null info fails on the first property read.
	''' </summary>
	Public Sub New(ByVal info As RectangularLayoutInfo)
		Me.Count = New Vector3WithEvents(info.Count)
		Me.Spacing = New Vector3WithEvents(info.Spacing)
		Me.StartSpacing = New Vector3WithEvents(info.StartSpacing)
	End Sub
#End Region

	Public Overrides Function ToString() As String
		Return String.Format("{0};  {1};  {2}", Me.Count, Me.Spacing, Me.StartSpacing)
	End Function

End Class
