/*
 * Sorts Revit built-in categories into CategoryType groups (Common, Model, AnalyticalModel,
 * Annotation) using one lookup table that is built on first use. Data builds the table through
 * CreateData and keeps it in a static field, so every caller shares it. Both GetCategoryType
 * overloads read through Data, and the Category overload first converts the category's id to a
 * BuiltInCategory. Any category that is not in the table resolves to Other.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace Valrefen.Revit
{
    /// <summary>
    /// Only has static members; the private constructor means no instance can be created.
    /// </summary>
    public sealed class CategoryTypeMap
    {
        /// <summary>
        /// Stays null until Data is first read, then holds the one table for the life of the
        /// process.
        /// </summary>
        private static Dictionary<BuiltInCategory, CategoryType> _Data;
        private CategoryTypeMap()
        {
        }

        /// <summary>
        /// Callers get the shared dictionary itself, so any entry added or removed through it
        /// changes the result of every later GetCategoryType call.
        /// </summary>
        public static Dictionary<BuiltInCategory, CategoryType> Data
        {
            get
            {
                // The table is built only on the first read; every later read returns the same
                // instance without rebuilding it.
                if (_Data is null)
                {
                    _Data = CreateData();
                }
                return _Data;
            }
        }

        /// <summary>
        /// Fills the table in four passes: the Common categories one by one, then one loop each for
        /// Model, AnalyticalModel and Annotation. Dictionary.Add throws ArgumentException on a
        /// repeated key, so a category must appear in only one of these groups; listing it twice
        /// would make the first read of Data throw.
        /// </summary>
        private static Dictionary<BuiltInCategory, CategoryType> CreateData()
        {
            Dictionary<BuiltInCategory, CategoryType> data = new Dictionary<BuiltInCategory, CategoryType>();
            // Walls, floors, roofs and ceilings are the only categories marked Common, and none of
            // them appears again in the lists below.
            data.Add(BuiltInCategory.OST_Ceilings, CategoryType.Common);
            data.Add(BuiltInCategory.OST_Walls, CategoryType.Common);
            data.Add(BuiltInCategory.OST_Floors, CategoryType.Common);
            data.Add(BuiltInCategory.OST_Roofs, CategoryType.Common);
            // Plain model categories, including MEP runs and fittings, structural members, rooms,
            // spaces, sites and lines, are tagged Model here.
            foreach (BuiltInCategory element in new List<BuiltInCategory>() {
    BuiltInCategory.OST_DuctTerminal,
    BuiltInCategory.OST_Areas,
    BuiltInCategory.OST_CableTrayFitting,
    BuiltInCategory.OST_CableTray,
    BuiltInCategory.OST_Casework,
    BuiltInCategory.OST_Columns,
    BuiltInCategory.OST_CommunicationDevices,
    BuiltInCategory.OST_ConduitFitting,
    BuiltInCategory.OST_Conduit,
    BuiltInCategory.OST_CurtainWallPanels,
    BuiltInCategory.OST_CurtaSystem,
    BuiltInCategory.OST_CurtainWallMullions,
    BuiltInCategory.OST_DataDevices,
    BuiltInCategory.OST_DetailComponents,
    BuiltInCategory.OST_Doors,
    BuiltInCategory.OST_DuctAccessory,
    BuiltInCategory.OST_DuctFitting,
    BuiltInCategory.OST_DuctInsulations,
    BuiltInCategory.OST_DuctLinings,
    BuiltInCategory.OST_PlaceHolderDucts,
    BuiltInCategory.OST_DuctCurves,
    BuiltInCategory.OST_ElectricalEquipment,
    BuiltInCategory.OST_ElectricalFixtures,
    BuiltInCategory.OST_Entourage,
    BuiltInCategory.OST_FireAlarmDevices,
    BuiltInCategory.OST_FlexDuctCurves,
    BuiltInCategory.OST_FlexPipeCurves,
    BuiltInCategory.OST_Furniture,
    BuiltInCategory.OST_FurnitureSystems,
    BuiltInCategory.OST_GenericModel,
    BuiltInCategory.OST_HVAC_Zones,
    BuiltInCategory.OST_LightingDevices,
    BuiltInCategory.OST_LightingFixtures,
    BuiltInCategory.OST_Lines,
    BuiltInCategory.OST_Mass,
    BuiltInCategory.OST_MechanicalEquipment,
    BuiltInCategory.OST_NurseCallDevices,
    BuiltInCategory.OST_Parking,
    BuiltInCategory.OST_Parts,
    BuiltInCategory.OST_PipeAccessory,
    BuiltInCategory.OST_PipeFitting,
    BuiltInCategory.OST_PipeInsulations,
    BuiltInCategory.OST_PlaceHolderPipes,
    BuiltInCategory.OST_PipeCurves,
    BuiltInCategory.OST_Planting,
    BuiltInCategory.OST_PlumbingFixtures,
    BuiltInCategory.OST_StairsRailing,
    BuiltInCategory.OST_Ramps,
    BuiltInCategory.OST_RasterImages,
    BuiltInCategory.OST_Roads,
    BuiltInCategory.OST_Rooms,
    BuiltInCategory.OST_SecurityDevices,
    BuiltInCategory.OST_ShaftOpening,
    BuiltInCategory.OST_Site,
    BuiltInCategory.OST_MEPSpaces,
    BuiltInCategory.OST_SpecialityEquipment,
    BuiltInCategory.OST_Sprinklers,
    BuiltInCategory.OST_Stairs,
    BuiltInCategory.OST_AreaRein,
    BuiltInCategory.OST_StructuralFramingSystem,
    BuiltInCategory.OST_StructuralColumns,
    BuiltInCategory.OST_StructConnections,
    BuiltInCategory.OST_FabricAreas,
    BuiltInCategory.OST_FabricReinforcement,
    BuiltInCategory.OST_StructuralFoundation,
    BuiltInCategory.OST_StructuralFraming,
    BuiltInCategory.OST_PathRein,
    BuiltInCategory.OST_Rebar,
    BuiltInCategory.OST_StructuralStiffener,
    BuiltInCategory.OST_StructuralTruss,
    BuiltInCategory.OST_TelephoneDevices,
    BuiltInCategory.OST_Topography,
    BuiltInCategory.OST_Windows,
    BuiltInCategory.OST_Wire
})
            {
                // For example, OST_Doors reaches this line and is stored as Model, while
                // OST_DoorTags is not in this list and is stored as Annotation further down.
                data.Add(element, CategoryType.Model);
            }

            // These analytical elements and structural load categories get their own group,
            // separate from the physical Model members they describe.
            foreach (BuiltInCategory element in new List<BuiltInCategory>() {
    BuiltInCategory.OST_BeamAnalytical,
    BuiltInCategory.OST_BraceAnalytical,
    BuiltInCategory.OST_ColumnAnalytical,
    BuiltInCategory.OST_FloorAnalytical,
    BuiltInCategory.OST_FoundationSlabAnalytical,
    BuiltInCategory.OST_IsolatedFoundationAnalytical,
    BuiltInCategory.OST_LinksAnalytical,
    BuiltInCategory.OST_AnalyticalNodes,
    BuiltInCategory.OST_WallFoundationAnalytical,
    BuiltInCategory.OST_WallAnalytical,
    BuiltInCategory.OST_BoundaryConditions,
    BuiltInCategory.OST_InternalLoads,
    BuiltInCategory.OST_LoadCases,
    BuiltInCategory.OST_Loads
})
            {
                // OST_ColumnAnalytical is stored here as AnalyticalModel; its tag category,
                // OST_ColumnAnalyticalTags, goes to Annotation instead.
                data.Add(element, CategoryType.AnalyticalModel);
            }

            // Tags, symbols, dimensions, grids, levels, sections, text, title blocks and similar
            // view-level items are all tagged Annotation.
            foreach (BuiltInCategory element in new List<BuiltInCategory>() {
    BuiltInCategory.OST_AdaptivePoints,
    BuiltInCategory.OST_DuctTerminalTags,
    BuiltInCategory.OST_BeamAnalyticalTags,
    BuiltInCategory.OST_BraceAnalyticalTags,
    BuiltInCategory.OST_ColumnAnalyticalTags,
    BuiltInCategory.OST_FloorAnalyticalTags,
    BuiltInCategory.OST_IsolatedFoundationAnalyticalTags,
    BuiltInCategory.OST_LinksAnalyticalTags,
    BuiltInCategory.OST_NodeAnalyticalTags,
    BuiltInCategory.OST_FoundationSlabAnalyticalTags,
    BuiltInCategory.OST_WallFoundationAnalyticalTags,
    BuiltInCategory.OST_WallAnalyticalTags,
    BuiltInCategory.OST_AreaLoadTags,
    BuiltInCategory.OST_AreaTags,
    BuiltInCategory.OST_AssemblyTags,
    BuiltInCategory.OST_StructuralBracePlanReps,
    BuiltInCategory.OST_CableTrayFittingTags,
    BuiltInCategory.OST_CableTrayTags,
    BuiltInCategory.OST_Callouts,
    BuiltInCategory.OST_CaseworkTags,
    BuiltInCategory.OST_CeilingTags,
    BuiltInCategory.OST_ColorFillLegends,
    BuiltInCategory.OST_CommunicationDeviceTags,
    BuiltInCategory.OST_ConduitFittingTags,
    BuiltInCategory.OST_ConduitTags,
    BuiltInCategory.OST_StructConnectionSymbols,
    BuiltInCategory.OST_ContourLabels,
    BuiltInCategory.OST_CurtainWallPanelTags,
    BuiltInCategory.OST_CurtaSystemTags,
    BuiltInCategory.OST_DataDeviceTags,
    BuiltInCategory.OST_DetailComponentTags,
    BuiltInCategory.OST_Dimensions,
    BuiltInCategory.OST_DisplacementPath,
    BuiltInCategory.OST_DoorTags,
    BuiltInCategory.OST_DuctAccessoryTags,
    BuiltInCategory.OST_DuctColorFills,
    BuiltInCategory.OST_DuctColorFillLegends,
    BuiltInCategory.OST_DuctFittingTags,
    BuiltInCategory.OST_DuctInsulationsTags,
    BuiltInCategory.OST_DuctLiningsTags,
    BuiltInCategory.OST_DuctTags,
    BuiltInCategory.OST_ElectricalEquipmentTags,
    BuiltInCategory.OST_ElectricalFixtureTags,
    BuiltInCategory.OST_Elev,
    BuiltInCategory.OST_FireAlarmDeviceTags,
    BuiltInCategory.OST_FlexDuctTags,
    BuiltInCategory.OST_FlexPipeTags,
    BuiltInCategory.OST_FloorTags,
    BuiltInCategory.OST_FootingSpanDirectionSymbol,
    BuiltInCategory.OST_FurnitureSystemTags,
    BuiltInCategory.OST_FurnitureTags,
    BuiltInCategory.OST_GenericAnnotation,
    BuiltInCategory.OST_GenericModelTags,
    BuiltInCategory.OST_Grids,
    BuiltInCategory.OST_GuideGrid,
    BuiltInCategory.OST_InternalAreaLoadTags,
    BuiltInCategory.OST_InternalLineLoadTags,
    BuiltInCategory.OST_InternalPointLoadTags,
    BuiltInCategory.OST_KeynoteTags,
    BuiltInCategory.OST_Levels,
    BuiltInCategory.OST_LightingDeviceTags,
    BuiltInCategory.OST_LightingFixtureTags,
    BuiltInCategory.OST_LineLoadTags,
    BuiltInCategory.OST_MassAreaFaceTags,
    BuiltInCategory.OST_MassTags,
    BuiltInCategory.OST_Matchline,
    BuiltInCategory.OST_MaterialTags,
    BuiltInCategory.OST_MechanicalEquipmentTags,
    BuiltInCategory.OST_MultiCategoryTags,
    BuiltInCategory.OST_NurseCallDeviceTags,
    BuiltInCategory.OST_PanelScheduleGraphics,
    BuiltInCategory.OST_ParkingTags,
    BuiltInCategory.OST_PartTags,
    BuiltInCategory.OST_PipeAccessoryTags,
    BuiltInCategory.OST_PipeColorFills,
    BuiltInCategory.OST_PipeColorFillLegends,
    BuiltInCategory.OST_PipeFittingTags,
    BuiltInCategory.OST_PipeInsulationsTags,
    BuiltInCategory.OST_PipeTags,
    BuiltInCategory.OST_PlanRegion,
    BuiltInCategory.OST_PlantingTags,
    BuiltInCategory.OST_PlumbingFixtureTags,
    BuiltInCategory.OST_PointLoadTags,
    BuiltInCategory.OST_SitePropertyLineSegmentTags,
    BuiltInCategory.OST_SitePropertyTags,
    BuiltInCategory.OST_StairsRailingTags,
    BuiltInCategory.OST_ReferenceLines,
    BuiltInCategory.OST_CLines,
    BuiltInCategory.OST_ReferencePoints,
    BuiltInCategory.OST_RevisionCloudTags,
    BuiltInCategory.OST_RevisionClouds,
    BuiltInCategory.OST_RoofTags,
    BuiltInCategory.OST_RoomTags,
    BuiltInCategory.OST_ScheduleGraphics,
    BuiltInCategory.OST_VolumeOfInterest,
    BuiltInCategory.OST_SectionBox,
    BuiltInCategory.OST_Sections,
    BuiltInCategory.OST_SecurityDeviceTags,
    BuiltInCategory.OST_SiteTags,
    BuiltInCategory.OST_MEPSpaceTags,
    BuiltInCategory.OST_SpanDirectionSymbol,
    BuiltInCategory.OST_SpecialityEquipmentTags,
    BuiltInCategory.OST_SpotCoordinates,
    BuiltInCategory.OST_SpotElevations,
    BuiltInCategory.OST_SpotSlopes,
    BuiltInCategory.OST_SprinklerTags,
    BuiltInCategory.OST_StairsLandingTags,
    BuiltInCategory.OST_StairsPaths,
    BuiltInCategory.OST_StairsRunTags,
    BuiltInCategory.OST_StairsSupportTags,
    BuiltInCategory.OST_StairsTags,
    BuiltInCategory.OST_StairsTriserNumbers,
    BuiltInCategory.OST_StructuralAnnotations,
    BuiltInCategory.OST_AreaReinSpanSymbol,
    BuiltInCategory.OST_AreaReinTags,
    BuiltInCategory.OST_BeamSystemTags,
    BuiltInCategory.OST_StructuralColumnTags,
    BuiltInCategory.OST_StructConnectionTags,
    BuiltInCategory.OST_FabricReinSpanSymbol,
    BuiltInCategory.OST_FabricReinforcementTags,
    BuiltInCategory.OST_StructuralFoundationTags,
    BuiltInCategory.OST_StructuralFramingTags,
    BuiltInCategory.OST_PathReinSpanSymbol,
    BuiltInCategory.OST_PathReinTags,
    BuiltInCategory.OST_RebarTags,
    BuiltInCategory.OST_StructuralStiffenerTags,
    BuiltInCategory.OST_TrussTags,
    BuiltInCategory.OST_TelephoneDeviceTags,
    BuiltInCategory.OST_TextNotes,
    BuiltInCategory.OST_TitleBlocks,
    BuiltInCategory.OST_ReferenceViewerSymbol,
    BuiltInCategory.OST_ViewportLabel,
    BuiltInCategory.OST_WallTags,
    BuiltInCategory.OST_WindowTags,
    BuiltInCategory.OST_WireTags,
    BuiltInCategory.OST_ZoneTags
})
            {
                // Each tag category is stored separately from the element category it labels, so a
                // tag never inherits its host's group.
                data.Add(element, CategoryType.Annotation);
            }

            // The finished table is returned to Data, which caches it in _Data.
            return data;
        }

        /// <summary>
        /// A null category throws NullReferenceException when Id is read.
        /// </summary>
        public static CategoryType GetCategoryType(Category category)
        {
            // Turns the category's element id number into the enum value. This only hits the table
            // when the id matches one of the listed BuiltInCategory values; any other id becomes
            // an enum value that is not a key and so resolves to Other.
            return GetCategoryType((BuiltInCategory)category.Id.Value);
        }

        /// <summary>
        /// Lookup never throws for a missing key. For example, OST_Walls gives Common, OST_Rebar
        /// gives Model, OST_Loads gives AnalyticalModel, and an unlisted value such as OST_Views
        /// gives Other.
        /// </summary>
        public static CategoryType GetCategoryType(BuiltInCategory category)
        {
            // The first call to this method builds the table through the Data getter.
            if (Data.TryGetValue(category, out CategoryType c))
            {
                return c;
            }
            // Other is never stored in the table; it is only the fallback for a category that has
            // no entry.
            return CategoryType.Other;
        }
    }
}
