Imports System.Runtime.Serialization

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
	Property PositionSettings As FormPositionSettings
End Interface

Public Interface IGeneralCalcPointGridSettings
	''' <summary>
	''' The DataMember name fixes the serialized element name. Renaming the property leaves
	''' stored data readable only while this name stays the same.
	''' </summary>
	<DataMember(Name:="PlanarCalcPointGrid")>
	Property PlanarCalcPointGrid As CalcPoints.PlanarCalcPointGrid
End Interface
