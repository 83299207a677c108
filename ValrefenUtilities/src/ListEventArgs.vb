
''' <summary>
''' Represents information about an action taken with an item in a list.
''' I.e. when it was: added, inserted, set, removed, cleared.
''' </summary>
''' <typeparam name="T">Type of the item.</typeparam>
Public Class ListEventArgs(Of T)
	Inherits EventArgs

	Public Property Cancel As Boolean

	''' <summary>
	''' Nothing unless set or passed in, so a missing index is told apart from index 0.
	''' </summary>
	Public Property Index As Integer?
	Public Property Item As T
	''' <summary>
	''' Likewise Nothing when a constructor without an exists flag was used.
	''' </summary>
	Public Property Exists As Boolean?

	Public Sub New()
	End Sub

	Public Sub New(item As T)
		Me.Item = item
	End Sub

	Public Sub New(item As T, exists As Boolean)
		Me.Item = item
		Me.Exists = exists
	End Sub

	Public Sub New(index As Integer, item As T)
		Me.Index = index
		Me.Item = item
	End Sub

	Public Sub New(index As Integer, item As T, exists As Boolean)
		Me.Index = index
		Me.Item = item
		Me.Exists = exists
	End Sub

End Class
