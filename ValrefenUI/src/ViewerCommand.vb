''' <summary>
''' The commands of the viewers' tool bars, which a host may hide (Viewer.CommandVisible) or move
''' to the overflow menu (Viewer.CommandOverflow). A command that a viewer does not offer is
''' ignored.
''' </summary>
Public Enum ViewerCommand
    ToggleHelp
    SelectFont
    DefaultProjection
    DefaultCamera
    NorthArrowSettings
    LastAnnotationSettings
    MeasureObjectDistance
    MeasureSceneDistance
    MeasureNodeAngles
    MeasureTriangle
    MeasureQuadrilateral
    MeasurePolyline
    MeasurePolygon
    ViewTextPoints
    ViewFloorOutlines
    RoomTool
    ShopDrawingTool
    SectionTool
    PanTool
    DistanceTool
    LeasableAreaTool
    PlanarFaceTool
    CommandRendering
    CommandSample
    CommandSampleDisplay
    CommandManualPhotometricShading
End Enum
