Imports System.Runtime.Serialization

''' <summary>
''' Index is not declared ReadOnly, so implementers must allow both reading and setting it.
''' </summary>
Public Interface IIndexable
	Property Index() As Integer
End Interface

Public Interface IInvalidatable
	Sub Invalidate()
End Interface

Public Interface IShowHelp
	Sub ShowHelp()
End Interface

Public Interface IFormGeneralSettings
	''' <summary>
	''' Implementers must also allow the position settings to be replaced, not only read.
	''' </summary>
	Property PositionSettings As FormPositionSettings
End Interface
