/*
 * Wraps a Revit view and keeps add-in state on it in shared parameters: a sorted,
 * semicolon-separated list of group names, the daylight function and the results display mode.
 * Every read parses the parameter text again. Every write runs inside a document transaction. The
 * daylight and results writers detach the view template during the write and restore it
 * afterwards. Instances are only made through Create, and the wrapper caches nothing beyond the
 * view itself.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;

using Valrefen.Core;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class ViewWrapper
    {
        /// <summary>
        /// Separates group names inside GroupsText. A group name containing it would come back as
        /// several groups on the next read.
        /// </summary>
        private static string GroupDelimiter = ";";

        public static ViewWrapper Create( View view )
        {
            return new ViewWrapper( view );
        }

        private ViewWrapper( View view )
        {
            View = view;
        }

        public View View { get; private set; }

        public string ViewName
        {
            get { return View.Name; }
        }
        public Document Document
        {
            get { return View.Document; }
        }
        public List<string> Groups
        {
            // Empty entries are dropped, so empty text gives an empty list and "a;;b" gives two
            // groups. Each read returns a fresh list.
            get { return GroupsText.Split( new string[] { GroupDelimiter }, StringSplitOptions.RemoveEmptyEntries ).ToList(); }
            set
            {
                // Names are sorted before joining, so setting ["b","a"] stores "a;b". Duplicates
                // in the value are kept.
                GroupsText = String.Join( GroupDelimiter, value.OrderBy( ( s ) => s ) );
            }
        }
        public string GroupsText
        {
            get
            {
                // Returns an empty string if no value has been set.
                var param = View.SharedParameter( SharedParameter.ViewGroups );
                return param.AsString().EmptyIfNull();
            }
            set
            {
                // The bool returned by Set is handed to InvokeTransaction together with the
                // transaction name and the failure message.
                View.Document.InvokeTransaction( () =>
                {
                    var param = View.SharedParameter( SharedParameter.ViewGroups );
                    return param.Set( value );
                }, "Set View Groups Parameter",  "Could Not Set View Groups Parameter" );
            }
        }

        /// <summary>
        /// Add a group to this view
        /// </summary>
        /// <param name="name">Group Name</param>
        public void AddGroup( string name )
        {
            // If the group is already applied then do nothing.
            if ( Groups.Contains( name ) )
                return;

            // Groups returns a new list, so the added name reaches the view only when it is
            // assigned back. That assignment re-sorts the list and writes it in one transaction.
            var groups = Groups;
            groups.Add( name );
            Groups = groups;
        }

        /// <summary>
        /// Remove a group from this view
        /// </summary>
        /// <param name="name">Group Name</param>
        public void RemoveGroup( string name )
        {
            // If the group is not applied then do nothing.
            if ( !Groups.Contains( name ) )
                return;

            // Same read-modify-write as AddGroup: the assignment re-sorts and rewrites the whole
            // text.
            var groups = Groups;
            groups.Remove( name );
            Groups = groups;
        }

        /// <summary>
        /// Only the two daylight functions a form can offer; None and any other SurfaceDaylightType
        /// values have no member here.
        /// </summary>
        public enum SupportedSurfaceDaylightTypes
        {
            Exterior = 2,
            Interior = 1
        }

        public SupportedSurfaceDaylightTypes DaylightFunctionForm
        {
            get
            {
                var mode = DaylightFunction;

                if ( mode == SurfaceDaylightType.Interior )
                    return SupportedSurfaceDaylightTypes.Interior;
                else if ( mode == SurfaceDaylightType.Exterior )
                    return SupportedSurfaceDaylightTypes.Exterior;

                // Any other stored value, including None or unparsable text, is shown as Interior.
                // The parameter itself is not changed by reading it.
                return SupportedSurfaceDaylightTypes.Interior;
            }
            set
            {
                // Only a value outside the two members, such as a cast integer, reaches the last
                // branch and falls back to Interior.
                if ( value == SupportedSurfaceDaylightTypes.Interior )
                    DaylightFunction = SurfaceDaylightType.Interior;
                else if ( value == SupportedSurfaceDaylightTypes.Exterior )
                    DaylightFunction = SurfaceDaylightType.Exterior;
                else
                    DaylightFunction = SurfaceDaylightType.Interior;
            }
        }

        public SurfaceDaylightType DaylightFunction
        {
            get
            {
                var parameter = View.SharedParameter( SharedParameter.ViewDaylightFunction );
                // Text that does not parse as a SurfaceDaylightType, empty text included, reads as
                // None; ApplyDaylightFunction depends on that.
                return parameter.AsString().ParseEnumOrDefault( SurfaceDaylightType.None );
            }
            set
            {
                View.Document.InvokeTransaction( () =>
                {
                    return SetDaylightFunctionInternal( value );
                }, "Set View Daylight Function", "Could not set View Daylight Function" );
            }
        }

        private bool SetDaylightFunctionInternal( SurfaceDaylightType daylightFunction )
        {
            // The template id is saved, cleared for the write and then restored, so the view ends
            // with the same template and the value is written on the view itself.
            var id = View.ViewTemplateId;
            View.ViewTemplateId = ElementId.InvalidElementId;
            // Stores the enum by its name, which the getter parses back.
            var result = View.SharedParameter( SharedParameter.ViewDaylightFunction ).Set( daylightFunction.ToString(), null, RevitTransactionWrapper.TransactionWrapper.NewOrExistingTransaction );
            View.ViewTemplateId = id;
            return result;
        }

        /// <summary>
        /// Keeps the calc points families shown in this view after its categories were isolated:
        /// the categories of the document's calc points instances are shown again. The name is
        /// the transaction's, as the filter this stands for.
        /// </summary>
        public void ApplyCalcPointsFamilyFilter( string filterName )
        {
            // Categories are deduplicated by id. Three definitions whose instances share one
            // category give a single entry. Definitions with no instance or no category are
            // skipped.
            var categories = Document.GetCalcPointsDefinitions().Select( d => d.Instance?.Category ).Where( c => c != null ).GroupBy( c => c.Id.Value ).Select( g => g.First() ).ToList();
            // No transaction is opened when there is nothing to show.
            if ( categories.Count == 0 ) return;
            Document.InvokeTransaction( () => { foreach ( var category in categories ) View.SetCategoryHidden( category.Id, false ); }, filterName );
        }

        /// <summary>
        /// Sets this View's SurfaceDaylightType to Interior if the value has not been explicitly set
        /// </summary>
        public void ApplyDaylightFunction()
        {
            // An explicit Interior or Exterior is left alone; only an unset or unparsable value is
            // replaced.
            if ( DaylightFunction == SurfaceDaylightType.None )
                DaylightFunction = SurfaceDaylightType.Interior;
        }

        public bool SpatialMapMode
        {
            get
            {
                var parameter = View.SharedParameter( SharedParameter.ViewResultsMode );
                // A view without the parameter counts as points mode instead of failing.
                if ( parameter is null )
                    return false;

                // Needs an exact, case-sensitive match. Any other text, empty included, means
                // false.
                if ( parameter.AsString() == "Spatial Maps" )
                    return true;
                return false;
            }

            set
            {
                // true writes "Spatial Maps" and false writes "Points", and only the first is the
                // text the getter tests for.
                if ( value == true )
                {
                    // Spatial Map mode is enabled
                    View.Document.InvokeTransaction( () =>
                    {
                        return SetSpatialMapModeInternal( "Spatial Maps" );
                    }, "Set View Spatial Map Mode", "Could not set View Spatial Map Mode" );
                }
                else
                {
                    // Spatial Map mode is disabled
                    View.Document.InvokeTransaction( () =>
                    {
                        return SetSpatialMapModeInternal( "Points" );
                    }, "Set View Spatial Map Mode", "Could not set View Spatial Map Mode" );
                }
            }
        }

        private bool SetSpatialMapModeInternal( string mode )
        {
            // Same template detach-and-restore as SetDaylightFunctionInternal, so the view keeps
            // its template.
            var id = View.ViewTemplateId;
            View.ViewTemplateId = ElementId.InvalidElementId;
            var result = View.SharedParameter( SharedParameter.ViewResultsMode ).Set( mode.ToString(), null, RevitTransactionWrapper.TransactionWrapper.NewOrExistingTransaction );
            View.ViewTemplateId = id;
            return result;
        }

        public Phase Phase
        {
            get { return View.GetPhase(); }
            set { View.SetPhase( value ); }
        }
    }
}
