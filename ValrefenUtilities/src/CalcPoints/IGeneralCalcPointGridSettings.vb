Imports System.Runtime.Serialization

Public Interface IGeneralCalcPointGridSettings
	''' <summary>
	''' The DataMember name fixes the serialized element name. Renaming the property leaves
	''' stored data readable only while this name stays the same.
	''' </summary>
	<DataMember(Name:="PlanarCalcPointGrid")>
	Property PlanarCalcPointGrid As CalcPoints.PlanarCalcPointGrid
End Interface
