/*
 * Builds a pair of isometric views for daylighting: an interior view showing building categories
 * and an exterior view showing only toposolids. CreateDaylightViews creates both views through
 * ViewWrapper and tags each with its daylight function. It then isolates the matching categories,
 * shows the calc points categories again in the interior view, and switches both views to
 * daylighting calculation. The category lists are built lazily from the document given to the
 * constructor and cached for the life of the instance.
 */
using Autodesk.Revit.DB;

using Valrefen.Core;
using Valrefen.Revit.My.Resources;

using System.Collections.Generic;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class DaylightViewCreator
    {
        /// <summary>
        /// Supplies the category objects and is the document in which the views are created.
        /// </summary>
        private Document Doc;

        /// <summary>
        /// Null until CreateDaylightViews has run.
        /// </summary>
        public ViewWrapper ExteriorView;
        public ViewWrapper InteriorView;

        private List<Category> _InteriorCategories;
        private List<Category> _ExteriorCategories;

        private List<Category> InteriorCategories
        {
            get
            {
                // Built on first use and reused afterwards. Each entry is the document's Category
                // object for one built-in category.
                if ( _InteriorCategories is null )
                {
                    _InteriorCategories = new List<Category>();

                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Ceilings] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_CurtainWallPanels] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_CurtainWallMullions] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Doors] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Floors] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_GenericModel] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Ramps] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Roofs] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Stairs] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Walls] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Windows] );
                    _InteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Toposolid] );
                }

                return _InteriorCategories;
            }
        }

        private List<Category> ExteriorCategories
        {
            get
            {
                // A one-entry list, cached the same way as the interior list.
                if ( _ExteriorCategories is null )
                {
                    _ExteriorCategories = new List<Category>();

                    _ExteriorCategories.Add( Doc.Settings.Categories[BuiltInCategory.OST_Toposolid] );
                }

                return _ExteriorCategories;
            }
        }
        
        private List<Element> InteriorElements = new List<Element>();
        private List<Element> ExteriorElements = new List<Element>();

        public DaylightViewCreator( Document doc )
        {
            Doc = doc;
        }

        public void CreateDaylightViews( string interiorViewName, string exteriorViewName )
        {
            // Each call creates new views with the given names and replaces the references held
            // here, so repeated calls add more views to the document.
            InteriorView = ViewWrapper.Create( Doc.CreateDefaultIsometricView( interiorViewName ) );
            ExteriorView = ViewWrapper.Create( Doc.CreateDefaultIsometricView( exteriorViewName ) );

            // Each assignment runs its own transaction inside ViewWrapper.
            InteriorView.DaylightFunction = SurfaceDaylightType.Interior;
            ExteriorView.DaylightFunction = SurfaceDaylightType.Exterior;

            InteriorView.View.IsolateCategoryVisibility( InteriorCategories );
            ExteriorView.View.IsolateCategoryVisibility( ExteriorCategories );

            // Runs after the isolation so the calc points categories it shows again stay visible;
            // the exterior view gets no such step.
            InteriorView.ApplyCalcPointsFamilyFilter( $"{ApplicationData.ProductNameId} {ApplicationData.DefaultCalcPointsName} Filter" );

            InteriorView.View.SetCalculationMode( CalculationMode.Daylighting );
            ExteriorView.View.SetCalculationMode( CalculationMode.Daylighting );
        }
    }
}
