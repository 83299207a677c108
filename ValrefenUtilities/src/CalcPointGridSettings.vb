' Data-contract settings holding one PlanarCalcPointGrid, serialized under that element name with
' an empty namespace. The grid is newly constructed on creation.
Imports System.Runtime.Serialization
Imports Valrefen.Utilities.CalcPoints

<DataContract(Namespace:="")> _
 Public Class CalcPointGridSettings
    Implements IGeneralCalcPointGridSettings

    <DataMember(Name:="PlanarCalcPointGrid")> _
    Public Property PlanarCalcPointGrid As PlanarCalcPointGrid Implements IGeneralCalcPointGridSettings.PlanarCalcPointGrid

    Public Sub New()
        PlanarCalcPointGrid = New PlanarCalcPointGrid
    End Sub
End Class
