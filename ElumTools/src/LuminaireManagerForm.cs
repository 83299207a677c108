/*
 * Runs a Revit dialog that lists luminaire family types, or per-source instance records, in a
 * DevExpress banded grid, and shows the focused row in a photometric viewer beside it. The grid
 * reads from caches that are built on first use: Symbols for the types tab, and Instances expanded
 * into Sources, then DistinctSources and IdenticalInstanceCounts, for the instances tab. Code that
 * changes the document sets the affected caches to null so the getters rebuild them. ChangeView
 * rebinds the grid whenever the tab or the selection filter changes, with UpdatingDataSource
 * raised so focus events are ignored meanwhile. Viewer edits are buffered and written to the
 * outgoing type on row change, view change or OK. Photometric files reach a type through a file
 * dialog, a grid button, the viewer, or a dropped file, URL or Instabase link, and each of these
 * paths goes through OnNewPhotometricFile.
 */
using System.Collections.Generic;
using Autodesk.Revit.DB;
using ElumTools;
using Valrefen.Revit;
using Valrefen.UI;
using System;
using System.IO;
using System.Windows.Forms;
using System.Linq;
using DevExpress.XtraBars;
using ElumTools.Resources;
using Valrefen.Core;
using DevExpress.Data.Parsing;
using Valrefen.Core.Photometry;
using Microsoft.VisualBasic;
using System.Drawing;
using System.Threading;
using DevExpress.XtraGrid.Selection;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Views.BandedGrid.ViewInfo;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.Data;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using System.Diagnostics;
using System.Text;
using DevExpress.Utils.Drawing;
using TaskDialog = Valrefen.UI.TaskDialog;

namespace ElumTools
{
  /// <summary>
  /// Windows-only form. InitializeComponent at the end builds the controls and wires the event
  /// handlers used above.
  /// </summary>
  [System.Runtime.Versioning.SupportedOSPlatform("windows")]
  [Microsoft.VisualBasic.CompilerServices.DesignerGenerated]
  public class LuminaireManagerForm : global::Valrefen.Revit.ValrefenRevitForm
  {
    /// <summary>
    /// Backing field for Symbols. Null means the list is rebuilt on next access. Duplicate appends
    /// new types to it directly.
    /// </summary>
    private List<LuminaireFamilySymbol> _Symbols;

    /// <summary>
    /// Backing field for Instances. DeleteSymbol prunes it in place if it is already built; other
    /// document changes reset it to null.
    /// </summary>
    private IReadOnlyList<LuminaireFamilyInstance> _Instances;

    /// <summary>
    /// Derived from Instances, so it must be reset whenever _Instances is replaced or pruned, or it
    /// would list sources of deleted or outdated instances.
    /// </summary>
    private List<FbxInstanceLightSourceRecord> _Sources;

    /// <summary>
    /// Derived from _Sources; it is reset together with it.
    /// </summary>
    private List<FbxInstanceLightSourceRecord> _DistinctSources;

    /// <summary>
    /// Derived from _Sources; it is reset together with it, because its keys and counts follow the
    /// current instance set.
    /// </summary>
    private Dictionary<string, int> _IdenticalInstanceCounts;

    /// <summary>
    /// The document passed to the constructor. It supplies the type and instance lists, the working
    /// 3D view, and the document-wide name set for duplicates.
    /// </summary>
    private Document Doc;

    /// <summary>
    /// Becomes true only at the end of Initialize. Until then the tab and selection-filter handlers
    /// skip rebuilding, so the Checked assignment inside Initialize does not cause a second
    /// ChangeView.
    /// </summary>
    private bool Initialized;

    /// <summary>
    /// Null when a constructor without a selection is used. Both selection helpers and
    /// HasSelectedLuminaires treat null as an empty selection.
    /// </summary>
    private List<Element> SelectedElements;

    /// <summary>
    /// Computed once in Initialize from SelectedElements. It includes the types of shared child and
    /// parent luminaires of each selected instance.
    /// </summary>
    private List<LuminaireFamilySymbol> SelectedLuminaireSymbols;

    /// <summary>
    /// Computed once in Initialize. Besides the selected instances, it holds their shared child and
    /// parent instances.
    /// </summary>
    private List<LuminaireFamilyInstance> SelectedLuminaireInstances;

    /// <summary>
    /// Ids of non-linked luminaire instances visible in the Luminaire Manager working 3D view. The
    /// set is passed to the viewer each time a type is loaded.
    /// </summary>
    private HashSet<ElementId> LuminaireInstancesVisibleInLuminairesView;

    /// <summary>
    /// True while ChangeView rebinds and regroups the grid. viewLuminaires_FocusedRowChanged
    /// returns immediately while it is set.
    /// </summary>
    private bool UpdatingDataSource;

    /// <summary>
    /// Built lazily. When "selected only" yields no types, the whole document's types are used
    /// instead, so the list is never empty just because of the filter.
    /// </summary>
    private List<LuminaireFamilySymbol> Symbols
    {
      get
      {
        if ( _Symbols == null )
        {
          // The filter applies only when selected instances exist; HasSelectedLuminaires checks
          // instances, not SelectedLuminaireSymbols.
          if ( ShowSelectedLuminairesOnly && HasSelectedLuminaires )
          {
            // ToList gives a separate list, so types appended by Duplicate never go into
            // SelectedLuminaireSymbols.
            _Symbols = SelectedLuminaireSymbols.ToList();
          }
          if ( _Symbols == null || _Symbols.Count == 0 )
          {
            _Symbols = Doc.GetLuminaireFamilySymbols();
          }
        }
        return _Symbols;
      }
    }

    /// <summary>
    /// Follows the same pattern as Symbols: the selected instances when filtering, otherwise the
    /// document's instances.
    /// </summary>
    private IReadOnlyList<LuminaireFamilyInstance> Instances
    {
      get
      {
        if ( _Instances == null )
        {
          if ( ShowSelectedLuminairesOnly && HasSelectedLuminaires )
          {
            _Instances = SelectedLuminaireInstances.ToList();
          }
          if ( _Instances == null || _Instances.Count == 0 )
          {
            // The document fallback asks only for instances with light sources. The selected path
            // takes SelectedLuminaireInstances as collected.
            _Instances = Doc.GetLuminaireFamilyInstancesWithLightSources();
          }
        }
        return _Instances;
      }
    }

    /// <summary>
    /// One record per FBX light source index, so an instance with three sources yields three
    /// records.
    /// </summary>
    private IReadOnlyList<FbxInstanceLightSourceRecord> Sources
    {
      get
      {
        if ( _Sources == null )
        {
          _Sources = new List<FbxInstanceLightSourceRecord>();
          foreach ( LuminaireFamilyInstance instance in Instances )
          {
            // An instance with an empty FbxSources list adds no record and so never appears on the
            // instances tab.
            for ( int i = 0; i <= instance.FbxSources.Count - 1; i++ )
              _Sources.Add( new FbxInstanceLightSourceRecord( instance, i ) );
          }
        }
        return _Sources;
      }
    }

    /// <summary>
    /// One row per distinct Key, sorted by family and then by type name.
    /// </summary>
    private IReadOnlyList<FbxInstanceLightSourceRecord> DistinctSources
    {
      get
      {
        if ( _DistinctSources == null )
        {
          // DistinctBy keeps the first record of each Key in Sources order, which follows
          // Instances order, before the sort is applied.
          _DistinctSources = Sources.DistinctBy( s => s.Key ).OrderBy( s => s.FamilyName ).ThenBy( s => s.SymbolName ).ToList();
        }
        return _DistinctSources;
      }
    }

    /// <summary>
    /// Counts distinct instances per GroupKey by UniqueId, so several sources in one instance count
    /// it once.
    /// </summary>
    private Dictionary<string, int> IdenticalInstanceCounts
    {
      get
      {
        if ( _IdenticalInstanceCounts == null )
        {
          _IdenticalInstanceCounts = new Dictionary<string, int>();
          // Example: GroupKey "A" has three records, two from instance X and one from instance Y.
          // The distinct UniqueIds are X and Y, so the count is 2.
          var groups = Sources.GroupBy( s => s.GroupKey );
          foreach ( var group in groups )
          {
            var count = group.Select( s => s.Instance.Instance ).DistinctBy( i => i.UniqueId ).Count();
            _IdenticalInstanceCounts[group.Key] = count;
          }
        }
        return _IdenticalInstanceCounts;
      }
    }

    /// <summary>
    /// Both the element selection and the luminaire instances found in it must be non-empty. A
    /// selection of only non-luminaire elements therefore counts as no selection.
    /// </summary>
    private bool HasSelectedLuminaires
    {
      get
      {
        if ( SelectedElements == null ) return false;
        if ( SelectedElements.Count == 0 ) return false;
        if ( SelectedLuminaireInstances == null ) return false;
        if ( SelectedLuminaireInstances.Count == 0 ) return false;
        return true;
      }
    }

    /// <summary>
    /// Opens without a selection and without settings info, so the selected-only button starts
    /// unchecked and hidden.
    /// </summary>
    public LuminaireManagerForm( Document doc ) : this( doc, null ) { }

    /// <summary>
    /// Opens without a selection; selectedElements becomes null, which every selection helper here
    /// treats as empty.
    /// </summary>
    public LuminaireManagerForm( Document doc, ValrefenSettingsProviderInfo info ) : this( doc, null, info ) { }

    /// <summary>
    /// Names of types duplicated in this session. UpdateFilters adds them to the filter so new,
    /// unplaced copies stay visible until "show unused" is turned on.
    /// </summary>
    private List<string> RecentSymbolCopyNames = new();

    /// <summary>
    /// InitializeComponent must run before Initialize, because Initialize reads and sets controls
    /// such as the tab and the tool buttons.
    /// </summary>
    public LuminaireManagerForm( Document doc, List<ElementInfo> selectedElements, ValrefenSettingsProviderInfo info )
      : base( info, ApplicationData.GetHelpTopicProvider( ElumToolsHelpId.LuminaireManager ) )
    {
      InitializeComponent();
      Doc = doc;
      // The null-conditional keeps SelectedElements null when no selection was passed.
      SelectedElements = selectedElements?.Select( e => e.Element ).ToList();
      Icon = Icon.FromHandle( Images.LuminaireManagerCommand_Large.GetHicon() );
      // ToolStripManager.Renderer is a static property, so this renderer applies to tool strips
      // across the application, not only this form.
      ToolStripManager.Renderer = new ValrefenToolStripRendererVisualStudio2010();
      Initialize();
    }

    private void Initialize()
    {
      // Both selection lists must exist before HasSelectedLuminaires is read on the next lines.
      SelectedLuminaireSymbols = GetSelectedLuminaireSymbols( SelectedElements );
      SelectedLuminaireInstances = GetSelectedLuminaireInstances( SelectedElements );

      // With a selection the filter starts on. Its CheckedChanged handler returns at once here
      // because Initialized is still false.
      chkShowSelectedLuminaires.Checked = HasSelectedLuminaires;

      var view3d = Doc.FindOrCreateWorkingView3d( ElumToolsWorkingView.LuminaireManager );
      // Taken once at start-up; later changes to that view are not reflected while the form is
      // open.
      LuminaireInstancesVisibleInLuminairesView = Doc.GetNonLinkedLuminaireInstanceElementIdsVisibleInLuminairesView( view3d );

      // ChangeView binds the initial tab before Localize runs. Initialized is set last so handlers
      // fired during setup do nothing.
      ChangeView();
      Localize();
      Initialized = true;
    }

    /// <summary>
    /// Adds localization of the tool strip and of the grid's captions to the base form's
    /// localization.
    /// </summary>
    public override void Localize()
    {
      base.Localize();
      ToolStrip1.Localize();
      LocalizeGrid( viewLuminaires, grdLuminaires );

      // The German captions are longer, so these tool buttons are widened by 20%; for example, 171
      // px becomes 205 px.
      if ( System.Threading.Thread.CurrentThread.CurrentUICulture.ThreeLetterISOLanguageName.ToLower() == "deu" )
      {
        chkShowSelectedLuminaires.Width = ( int )Math.Round( 1.2 * chkShowSelectedLuminaires.Width );
        chkShowUnusedLuminaires.Width = ( int )Math.Round( 1.2 * chkShowUnusedLuminaires.Width );
        btnPhotometricInstabase.Width = ( int )Math.Round( 1.2 * btnPhotometricInstabase.Width );
      }
    }

    /// <summary>
    /// Rebuilds the grid for the active tab. UpdatingDataSource stays true throughout, so
    /// FocusedRowChanged ignores the focus changes caused by rebinding and regrouping. Pending
    /// viewer edits are saved first because SelectedSymbol is cleared right after.
    /// </summary>
    private void ChangeView()
    {
      UpdatingDataSource = true;
      SaveChangesToPreviousSelection();
      // The names are captured before the selection is cleared. Each branch uses the other tab's
      // name, so the same type stays focused when switching tabs: the symbol tab looks up the
      // record's name, and the instance tab looks up the symbol's name.
      var symbolName = SelectedSymbol?.SymbolName;
      var recordName = SelectedRecord?.SymbolName;
      SelectedSymbol = null;
      SelectedRecord = null;
      if ( FamilySymbolMode )
      {
        // A nested field path, so each type row shows how many instances it has. UpdateFilters
        // filters on the same path.
        columnInstance.FieldName = "Instances.Count";

        // Reading Symbols here builds the list if a cache reset left it null.
        grdLuminaires.DataSource = Symbols;
        // Looks up the name taken from the previous instance-tab record. With no match, -1 is
        // returned and the grid's default focus stays.
        var rowHandle = GetSymbolRowHandle( recordName );
        if ( rowHandle >= 0 )
          viewLuminaires.FocusedRowHandle = rowHandle;

        bandLuminaire.Visible = true;
        columnFamily.Visible = false;
        columnSymbol.Visible = true;
        columnInstance.Visible = true;

        // The type tab is grouped by family, so the hidden family column still appears as group
        // rows above its types.
        columnFamily.Group();
        columnSymbol.UnGroup();
        columnInstance.UnGroup();

        // Selected-only forces "show unused" off and disables it, so the filter that hides types
        // without instances stays in force.
        if ( ShowSelectedLuminairesOnly )
        {
          chkShowUnusedLuminaires.Checked = false;
          chkShowUnusedLuminaires.Enabled = false;
        }
        else
        {
          chkShowUnusedLuminaires.Enabled = true;
        }
      }
      else
      {
        // On the instance tab this column groups by GroupKey. Its cells and group rows show
        // IdenticalInstanceCounts values instead, through CustomColumnDisplayText and
        // CustomDrawGroupRow.
        columnInstance.FieldName = "GroupKey";

        // Reading DistinctSources builds Sources and the distinct list if they were reset.
        grdLuminaires.DataSource = DistinctSources;
        var rowHandle = GetRecordWithSymbolHandle( symbolName );
        if ( rowHandle >= 0 )
          viewLuminaires.FocusedRowHandle = rowHandle;

        // Three grouping levels: family, then type, then GroupKey. The columns are then hidden, so
        // each data row shows only the light source band.
        columnFamily.Group();
        columnSymbol.Group();
        columnInstance.Group();

        bandLuminaire.Visible = false;
        columnFamily.Visible = false;
        columnSymbol.Visible = false;
        columnInstance.Visible = false;

        // There is no unused-type filter on the instance tab; UpdateFilters clears filters there.
        chkShowUnusedLuminaires.Enabled = false;
      }

      // The selection was reset above, so the viewer is emptied. tabView_SelectedIndexChanged
      // loads the newly focused row afterwards.
      PhotometricDataViewer1.ClearLuminaireDefinition();

      UpdateFilters();

      // Without a selection the selected-only button is hidden, because checking it would only
      // fall back to the whole document.
      chkShowSelectedLuminaires.Visible = HasSelectedLuminaires;

      UpdatingDataSource = false;
    }

    /// <summary>
    /// Walks handles 0 to RowCount - 1 and returns the first type row whose name matches, with null
    /// treated as "". With the same type name in two families, the first one found wins.
    /// </summary>
    private int GetSymbolRowHandle( string symbolName )
    {
      for ( int i = 0; i <= viewLuminaires.RowCount - 1; i++ )
      {
        var symbol = viewLuminaires.GetRow( i ) as LuminaireFamilySymbol;
        if ( ( symbol?.SymbolName ?? "" )==( symbolName ?? "" )) return i;
      }
      return -1;
    }

    /// <summary>
    /// Same scan for instance records. Several records can share a type name; the first one found
    /// is focused.
    /// </summary>
    private int GetRecordWithSymbolHandle( string symbolName )
    {
      for ( int i = 0; i <= viewLuminaires.RowCount - 1; i++ )
      {
        var record = viewLuminaires.GetRow( i ) as FbxInstanceLightSourceRecord;
        if ( ( record?.SymbolName ?? "" ) == ( symbolName ?? "" ) ) return i;
      }
      return -1;
    }

    /// <summary>
    /// InitializeNewSelection loads the viewer for the focused row, because ChangeView cleared both
    /// selections and the programmatic focus was ignored.
    /// </summary>
    private void tabView_SelectedIndexChanged( object sender, EventArgs e )
    {
      if ( Initialized ) ChangeView();
      InitializeNewSelection( viewLuminaires.FocusedRowHandle );
      // The row above the focused one is scrolled into view so some context shows. Handles 0 and 1
      // need no scrolling.
      if ( viewLuminaires.FocusedRowHandle > 1 )
      {
        viewLuminaires.MakeRowVisible( viewLuminaires.FocusedRowHandle - 1 );
      }
    }

    /// <summary>
    /// The tab decides the mode: the family-types tab means type rows (LuminaireFamilySymbol), any
    /// other tab means source records.
    /// </summary>
    private bool FamilySymbolMode => tabView.SelectedTab == tabFamilyTypes;

    /// <summary>
    /// On the type tab the column shows Instances.Count unchanged. Because columnInstance filters
    /// on display text, the auto-filter row matches these shown strings.
    /// </summary>
    private void viewLuminaires_CustomColumnDisplayText( object sender, CustomColumnDisplayTextEventArgs e )
    {
      if ( e.Column == columnInstance )
      {
        if ( !FamilySymbolMode )
        {
          // ListSourceRowIndex indexes the bound list, so this lookup is only correct while
          // DistinctSources is the DataSource, which is true in this branch.
          e.DisplayText = IdenticalInstanceCounts[DistinctSources[e.ListSourceRowIndex].GroupKey].ToString();
        }
      }
    }

    /// <summary>
    /// The instance tab sorts by identical-instance count rather than by the GroupKey text held in
    /// the field. Both indices point into DistinctSources, the list bound in that mode.
    /// </summary>
    private void viewLuminaires_CustomColumnSort( object sender, CustomColumnSortEventArgs e )
    {
      if ( !FamilySymbolMode )
      {
        if ( e.Column == columnInstance )
        {
          var count1 = IdenticalInstanceCounts[DistinctSources[e.ListSourceRowIndex1].GroupKey];
          var count2 = IdenticalInstanceCounts[DistinctSources[e.ListSourceRowIndex2].GroupKey];
          e.Result = count1.CompareTo( count2 );
          e.Handled = true;
        }
      }
    }

    private void viewLuminaires_CustomDrawGroupRow( object sender, RowObjectCustomDrawEventArgs e )
    {
      if ( !FamilySymbolMode )
      {
        // On this view the group row info is a GridGroupRowInfo; the cast relies on that.
        GridGroupRowInfo info = ( GridGroupRowInfo )e.Info;
        if ( info.Column == columnInstance )
        {
          GroupRowInfo groupInfo = ( GroupRowInfo )info.RowKey;
          string key = groupInfo.GroupValue.ToString();
          // Group values come from the grid, so they are checked against the dictionary before
          // indexing.
          if ( IdenticalInstanceCounts.ContainsKey( key ) )
          {
            // Example: a GroupKey whose count is 4 is drawn as "Identical Instances:  4".
            info.GroupText = $"Identical Instances:  {IdenticalInstanceCounts[key]}";
          }
        }
      }
    }

    /// <summary>
    /// The help editors are tested in order, and the first failing condition wins. A symbol with no
    /// light source never gets the "wrong distribution" editor, even though that test would also
    /// fail.
    /// </summary>
    private void viewLuminaires_CustomRowCellEdit( object sender, CustomRowCellEditEventArgs e )
    {
      if ( e.Column == columnLightSourceDistribution )
      {
        // The auto-filter row keeps its default editor, so filtering by text in this column still
        // works.
        if (!viewLuminaires.IsFilterRow(e.RowHandle) )
        {
          if ( FamilySymbolMode )
          {
            // The file-load button is the default editor. It stays when the row is not a type,
            // such as a group row, or when every check below passes.
            e.RepositoryItem = RepositoryItemButtonEdit1;
            var symbol = viewLuminaires.GetRow( e.RowHandle ) as LuminaireFamilySymbol;
            if ( symbol != null )
            {
              if ( !symbol.ContainsLightSource )
              {
                e.RepositoryItem = btnNoLightSourceHelp;
              }
              else if ( !symbol.ContainsPhotometricLightSource )
              {
                e.RepositoryItem = btnWrongLightSourceHelp;
              }
              else if ( !symbol.ContainsValidPhotometricFile )
              {
                e.RepositoryItem = btnInvalidLightSourceHelp;
              }
              else if ( !symbol.ContainsSupportedPhotometricLightSource )
              {
                e.RepositoryItem = btnUnsupportedLightSource;
              }
            }
          }
        }
      }
      else if ( e.Column == columnLightSourceIsValid )
      {
        // In instance mode the row is not a LuminaireFamilySymbol, so this returns null and the
        // column keeps its designer editor, RepositoryItemCheckEdit1.
        var editor = getLightSourceIsValidEditor( sender, e );
        if ( editor != null )
        {
          e.RepositoryItem = getLightSourceIsValidEditor( sender, e );
        }
      }
    }

    /// <summary>
    /// Shows a hand cursor over the validity-check cells to mark them as clickable, and the default
    /// cursor everywhere else.
    /// </summary>
    private void viewLuminaires_MouseMove( object sender, MouseEventArgs e )
    {
      var info = viewLuminaires.CalcHitInfo( e.Location );
      if ( info.InRowCell && info.Column == columnLightSourceIsValid )
      {
        grdLuminaires.Cursor = Cursors.Hand;
      }
      else
      {
        grdLuminaires.Cursor = Cursors.Default;
      }
    }

    /// <summary>
    /// Returns RepositoryItemCheckEdit1 (photometric web images) for a type whose photometric
    /// source is valid, and RepositoryItemCheckEdit3 (no-photometry images) for any other type. It
    /// returns null when the type-name cell is null or the row is not a type.
    /// </summary>
    private RepositoryItem getLightSourceIsValidEditor( object sender, CustomRowCellEditEventArgs e )
    {
      var view = ( GridView )sender;
      var value = view.GetRowCellValue( e.RowHandle, columnSymbol );
      if ( value == null ) return null;
      var symbol = viewLuminaires.GetRow( e.RowHandle ) as LuminaireFamilySymbol;
      if ( symbol == null ) return null;
      else if ( symbol.ContainsValidPhotometricLightSource )
      {
        return RepositoryItemCheckEdit1;
      }
      else
      {
        return RepositoryItemCheckEdit3;
      }
    }

    private void viewLuminaires_CustomDrawColumnHeader( object sender, ColumnHeaderCustomDrawEventArgs e )
    {
      if ( e.Column == columnInstance )
      {
        // The Instances column is fixed at 55 px wide. Hiding the header's inner elements, such as
        // the sort glyph, leaves room for the caption. The bounds must then be recalculated so the
        // caption is laid out without them.
        foreach ( DrawElementInfo item in e.Info.InnerElements ) item.Visible = false;
        e.Painter.CalcObjectBounds( e.Info ); // Recalculate
      }
    }

    /// <summary>
    /// The default editor of the distribution column, for types that pass every check, opens the
    /// file dialog.
    /// </summary>
    private void RepositoryItemButtonEdit1_ButtonClick( object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e )
    {
      LoadPhotometricFile();
    }

    /// <summary>
    /// Button indices follow the order of btnCopyRenameDelete's buttons: 0 Duplicate, 1 Rename, 2
    /// Delete.
    /// </summary>
    private void btnCopyRenameDelete_ButtonClick( object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e )
    {
      switch ( e.Button.Index )
      {
        case 0:
          {
            // Duplicate. Candidate names come from every luminaire type in the document, not just
            // the filtered list, so the proposed name is unique across the document.
            if ( getSelectedSymbolOrDefault() is not LuminaireFamilySymbol symbol ) return;

            var names = Doc.GetLuminaireFamilySymbols().Select(x => x.SymbolName).Distinct();
            // The duplicate's proposed name comes from GetUniqueName, using the source type's name
            // and the document-wide name set.
            var proposedName = symbol.SymbolName.GetUniqueName( names, 2, " " );
            using ( var form = new NameOrRenameForm( proposedName, names ) )
            {
              if ( form.ShowDialog() == DialogResult.OK )
              {
                var typeName = form.NewName;
                // Revit runs the duplication inside a transaction. The result is appended to
                // _Symbols directly; _Symbols is non-null here because the grid is bound to it.
                var @newSymbol = RevitTransactionWrapper.InvokeTransaction( getSelectedSymbolOrDefault().Symbol.Document, () => getSelectedSymbolOrDefault().Symbol.Duplicate( typeName ), "Duplicate luminaire family type", "Could not duplicate luminaire family type" );
                _Symbols.Add( new LuminaireFamilySymbol( newSymbol ) );
                // The copy has no instances yet. Recording its name keeps the "[Instances.Count]
                // <> 0" filter in UpdateFilters from hiding it.
                RecentSymbolCopyNames.Add( typeName );
                // Instance-derived caches are reset so they are rebuilt lazily on next access.
                _Instances = null;
                _Sources = null;
                _DistinctSources = null;
                _IdenticalInstanceCounts = null;
                // RefreshDataSource makes the grid show the appended type; UpdateFilters then
                // rebuilds the filter string with the new name.
                grdLuminaires.RefreshDataSource();
                UpdateFilters();
              }
            }
            break;
          }

        case 1:
          {
            // Rename only sets SymbolName on the wrapper. Names already used by the listed types
            // are passed so the dialog can refuse a duplicate.
            using ( var form = new NameOrRenameForm( getSelectedSymbolOrDefault().SymbolName, getSelectedSymbolOrDefault().SymbolName, Symbols.Select( x => x.SymbolName ).Distinct() ) )
            {
              if ( form.ShowDialog() == DialogResult.OK )
              {
                // The wrapper is fetched again here, so the name goes to SelectedSymbol or,
                // failing that, to the focused row.
                getSelectedSymbolOrDefault().SymbolName = form.NewName;
                grdLuminaires.RefreshDataSource();
                // EndSelection closes the selection update so the grid reflects the changed name.
                viewLuminaires.EndSelection();
              }
            }
            break;
          }

        case 2:
          {
            // The id, document and instance count are read before DeleteSelectedRows removes the
            // row, because the selection may no longer resolve afterwards.
            var symbol = getSelectedSymbolOrDefault();
            var symbolId = symbol.Symbol.Id;
            var doc = symbol.Symbol.Document;
            var instanceCount = symbol.Instances.Count;
            // The grid row goes before the document element, so DeleteSymbol then reads the
            // neighbouring row as the new focus.
            viewLuminaires.DeleteSelectedRows();
            DeleteSymbol( doc, symbolId, instanceCount );
            break;
          }
      }
    }

    private void RenameSymbol( LuminaireFamilySymbol symbol, string newName )
    {
      symbol.SymbolName = newName;
    }

    /// <summary>
    /// Removes the type from the document. The cached instances are pruned only if they were
    /// already built; otherwise the lazy getter would load them just to filter them. Source caches
    /// are cleared to rebuild from the pruned instances.
    /// </summary>
    private void DeleteSymbol( Document doc, ElementId symbolId, int instanceCount )
    {
      // Ids are compared by numeric Value, so wrappers holding separate ElementId objects for the
      // same type still match.
      var symbolIdValue = symbolId.Value;
      if ( _Instances != null )
      {
        // Example: instances of types 101, 101 and 205 with 101 deleted leave only the 205
        // instance.
        _Instances = Instances.Where( x => x.Symbol.Symbol.Id.Value != symbolIdValue ).ToList();
      }

      // The delete runs in its own named transaction; Doc.Delete also removes the type's placed
      // instances, which the warning below reports.
      var typeIds = RevitTransactionWrapper.InvokeTransaction( doc, () => doc.Delete( symbolId ), "Delete luminaire family type", "Could not delete luminaire family type" );
      _Sources = null;
      _DistinctSources = null;
      _IdenticalInstanceCounts = null;

      // After the row is removed the grid focuses a neighbouring row, which becomes the new
      // selection.
      var row = viewLuminaires.GetFocusedRow();
      SelectedSymbol = row as LuminaireFamilySymbol;
      InitializeSelectedSymbol();

      // The count was taken before deletion. A nonzero value means placed instances went away with
      // the type, so the user is warned how many.
      if ( instanceCount > 0 ) Tooltips.FamilyInstancesDeletedWarning( instanceCount );
    }

    private void btnNoLightSourceHelp_ButtonClick( object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e )
    {
      // This help applies only to type rows, so a click on the instance tab does nothing.
      if ( FamilySymbolMode )
      {
        var exclamationTitle = "Invalid Light Source";
        var exclamationHeader = "No Light Source";
        var exclamationText = $"Possible Solutions: {Environment.NewLine}" +
                    " • Edit the family type and include a light" + Environment.NewLine +
                    "    source. " + Environment.NewLine +
                    " • Check whether luminaire contains a nested" + Environment.NewLine +
                    "    light source (Instances Tab). ";

        var exclamationLabel = new TaskDialogLabel( exclamationHeader, exclamationText );
        var exclamationDialog = new TaskDialog( exclamationTitle, exclamationLabel );
        exclamationDialog.MaximumWidth = 300;
        exclamationDialog.Show();
      }
    }

    /// <summary>
    /// Explains a type whose light source exists but is not photometric; the dialog is shown only
    /// on the type tab.
    /// </summary>
    private void btnWrongLightSourceHelp_ButtonClick( object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e )
    {
      if ( FamilySymbolMode )
      {
        var exclamationTitle = "Invalid Light Source";
        var exclamationHeader = "Unsupported Distribution Type";
        var exclamationText = $"To resolve: {Environment.NewLine}" +
                    " • Edit the family and change the light " + Environment.NewLine +
                    "    sources distribution to Photometric Web. ";

        var exclamationLabel = new TaskDialogLabel( exclamationHeader, exclamationText );
        var exclamationDialog = new TaskDialog( exclamationTitle, exclamationLabel );
        exclamationDialog.MaximumWidth = 300;
        exclamationDialog.Show();
      }
    }

    /// <summary>
    /// This editor has two buttons: index 0 loads a file and index 1 shows why no photometric file
    /// counts as valid.
    /// </summary>
    private void btnInvalidLightSourceHelp_ButtonClick( object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e )
    {
      switch ( e.Button.Index )
      {
        case 0:
          {
            LoadPhotometricFile();
            break;
          }

        case 1:
          {
            if ( FamilySymbolMode )
            {
              var exclamationTitle = "Invalid Light Source";
              var exclamationHeader = "No Photometric File.";
              var exclamationText = $"To Resolve: {Environment.NewLine}" +
                          " • Assign a photometric file to this family type.";

              var exclamationLabel = new TaskDialogLabel( exclamationHeader, exclamationText );
              var exclamationDialog = new TaskDialog( exclamationTitle, exclamationLabel );
              exclamationDialog.MaximumWidth = 300;
              exclamationDialog.Show();
            }

            break;
          }
      }
    }

    /// <summary>
    /// Both .ies and .xml are offered. Whatever is chosen goes through OnNewPhotometricFile, which
    /// reports parse errors and non-Type C files.
    /// </summary>
    private void LoadPhotometricFile()
    {
      using ( OpenFileDialog dialog = new OpenFileDialog() )
      {
        // Offers .ies and .xml files first, plus an all-files entry whose caption is localized.
        dialog.Filter = $"Photometry Files (*.ies; *.xml)|*.ies;*.xml|{"All Files".LocalizeOrDefault()} (*.*)|*.*";
        if ( dialog.ShowDialog() == DialogResult.OK )
        {
          OnNewPhotometricFile( dialog.FileName );
        }
      }
    }

    private void btnUnsupportedLightSourceHelp_ButtonClick( object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e )
    {
      // This reads the type from the selected symbol, falling back to the focused row.
      ShowUnsuppotredLightSourceMessage( getSelectedSymbolOrDefault().Photometry.Data.PhotometricType );
    }

    /// <summary>
    /// Builds the message around the given photometric type's name and does nothing outside type
    /// mode. The help button and OnNewPhotometricFile both call it.
    /// </summary>
    private void ShowUnsuppotredLightSourceMessage( global::Valrefen.Core.Photometry.PhotometricType type )
    {
      if ( FamilySymbolMode )
      {
        var exclamationTitle = "Unsupported Light Source";
        var exclamationHeader = "Unsupported Photometric Type";
        var exclamationText = $"File is a " + type.ToString() + $" Photometric file. {Environment.NewLine}{Environment.NewLine}" +
                    $"To Resolve: {Environment.NewLine}" +
                    $" • Assign a Type C photometric file.{Environment.NewLine}" +
                    $" • Convert using Photometric Toolbox®.";
        var exclamationLabel = new TaskDialogLabel( exclamationHeader, exclamationText );
        var exclamationDialog = new TaskDialog( exclamationTitle, exclamationLabel );
        exclamationDialog.MaximumWidth = 300;
        exclamationDialog.Show();
      }
    }

    /// <summary>
    /// Falls back to the focused row when nothing is stored. This covers button clicks on a row
    /// whose focus change was skipped while UpdatingDataSource was set.
    /// </summary>
    private LuminaireFamilySymbol getSelectedSymbolOrDefault()
    {
      // "as" binds tighter than "??", so the fallback is the focused row cast to a type. The
      // result is null on the instance tab or on a group row.
      return SelectedSymbol ?? viewLuminaires.GetFocusedRow() as LuminaireFamilySymbol;
    }

    /// <summary>
    /// Programmatic focus changes during ChangeView are skipped. Otherwise the edits are saved to
    /// the outgoing symbol before the selection moves.
    /// </summary>
    private void viewLuminaires_FocusedRowChanged( object sender, FocusedRowChangedEventArgs e )
    {
      if ( UpdatingDataSource ) return;
      SaveChangesToPreviousSelection();
      // The selection is cleared before the new row is read, so a group row or a record row leaves
      // no stale type selected.
      ResetSelection();
      InitializeNewSelection( e.FocusedRowHandle );
    }

    /// <summary>
    /// Viewer edits are applied only here: on row change, on view change and on OK. Cancel closes
    /// without calling this, so changes not yet applied are dropped.
    /// </summary>
    private void SaveChangesToPreviousSelection()
    {
      // The buffered model is applied only if a type is selected. Nothing is written to the
      // document when no type is selected.
      if ( ChangedSourceDefinition != null )
      {
        if ( SelectedSymbol != null )
        {
          SelectedSymbol.Update( ChangedSourceDefinition );
        }
      }
    }

    private void ResetSelection()
    {
      SelectedSymbol = null;
      SelectedRecord = null;
    }

    /// <summary>
    /// Negative handles are group rows or no row; they only clear the viewer. A row of the wrong
    /// type becomes null, which the Initialize methods also turn into a cleared viewer.
    /// </summary>
    private void InitializeNewSelection( int rowHandle )
    {
      if ( rowHandle >= 0 )
      {
        var row = viewLuminaires.GetRow( rowHandle );
        if ( FamilySymbolMode )
        {
          SelectedSymbol = row as LuminaireFamilySymbol;
          InitializeSelectedSymbol();
        }
        else
        {
          SelectedRecord = row as FbxInstanceLightSourceRecord;
          InitializeSelectedRecord();
        }
      }
      else
      {
        PhotometricDataViewer1.ClearLuminaireDefinition();
      }
    }

    private void InitializeSelectedSymbol()
    {
      if ( SelectedSymbol == null )
      {
        PhotometricDataViewer1.ClearLuminaireDefinition();
        return;
      }

      // A parse-error message is shown only when the source counts as valid photometric. Other
      // states are shown through the grid's help editors.
      if ( SelectedSymbol.ContainsValidPhotometricLightSource )
      {
        if ( SelectedSymbol.Photometry.HasParseErrors )
        {
          Messages.InvalidPhotometricFileMessage( SelectedSymbol.Photometry );
        }
      }

      // Shared parameters are validated before the viewer loads the symbol, so the viewer reads
      // the validated state.
      SelectedSymbol.ValidateSharedParameters();
      // The visible-instance set lets the viewer work with this type's instances in the working 3D
      // view.
      PhotometricDataViewer1.LoadLuminaireDefinition( SelectedSymbol, LuminaireInstancesVisibleInLuminairesView );
    }

    private void InitializeSelectedRecord()
    {
      if ( SelectedRecord == null )
      {
        PhotometricDataViewer1.ClearLuminaireDefinition();
        return;
      }

      if ( SelectedRecord.ContainsValidPhotometricLightSource )
      {
        if ( SelectedRecord.Source.Photometry.HasParseErrors )
        {
          Messages.InvalidPhotometricFileMessage( SelectedRecord.Source.Photometry );
        }
      }
      // Records are loaded without the visible-instance set and without shared-parameter
      // validation; only types get those.
      PhotometricDataViewer1.LoadLuminaireDefinition( SelectedRecord );
    }

    private PhotometricDataViewerViewModel ChangedSourceDefinition;

    /// <summary>
    /// Changes are only recorded here, and applied later by SaveChangesToPreviousSelection.
    /// Instance records are never updated, because SelectedSymbol is null in instance mode.
    /// </summary>
    private void PhotometricDataViewer1_SourceeDefinitionChanged( PhotometricDataViewerViewModel viewModel )
    {
      // Instance-tab edits are not buffered, since there is no type to write them to.
      if ( SelectedSymbol == null ) return;
      ChangedSourceDefinition = viewModel;
    }

    private void PhotometricDataViewer1_NewPhotometricFile( PhotometricDataViewerViewModel viewModel, string filepath )
    {
      // Files offered by the viewer are ignored unless a type is selected, so they never go into
      // an instance record.
      if ( SelectedSymbol == null ) return;
      OnNewPhotometricFile( filepath );
    }

    /// <summary>
    /// The file is always assigned to SelectedSymbol. A parse error or a non-Type C type only
    /// produces a message; the file stays loaded. Afterwards the viewer and grid are refreshed to
    /// show the new state.
    /// </summary>
    private void OnNewPhotometricFile( string filepath )
    {
      // Fills an empty selection from the focused row, for example after ChangeView or a drop
      // cleared it.
      SelectedSymbol ??= getSelectedSymbolOrDefault();
      var photometricFile = SelectedSymbol.LoadPhotometricFile( filepath );
      if ( photometricFile.HasParseErrors )
      {
        Messages.InvalidPhotometricFileMessage( photometricFile );
      }
      else
      {
        // The photometric type is checked only when parsing succeeded.
        if ( photometricFile.Data.PhotometricType != PhotometricType.TypeC )
        {
          ShowUnsuppotredLightSourceMessage( photometricFile.Data.PhotometricType );
        }
      }

      // Reloads the viewer with the new file and redraws the grid, so the help editors pick the
      // state that fits the new file.
      InitializeSelectedSymbol();
      grdLuminaires.RefreshDataSource();
    }

    /// <summary>
    /// Set only on the type tab and null on the instance tab; ChangeView and row changes reset it.
    /// </summary>
    private LuminaireFamilySymbol SelectedSymbol;

    /// <summary>
    /// Set only on the instance tab; it is cleared together with SelectedSymbol.
    /// </summary>
    private FbxInstanceLightSourceRecord SelectedRecord;

    /// <summary>
    /// Reapplies the type-tab filter; while "show unused" is checked, the filter is removed.
    /// </summary>
    private void chkShowUnusedLuminaires_CheckedChanged( object sender, EventArgs e )
    {
      UpdateFilters();
    }

    /// <summary>
    /// Symbol mode without "show unused" keeps types with instances plus any types copied this
    /// session. Single quotes are doubled so a name such as O'Neil stays one criteria literal.
    /// Turning "show unused" on empties the copy list, because every type is then visible anyway.
    /// </summary>
    private void UpdateFilters()
    {
      // Example: with "show unused" off and one copied name "Copy 2", the filter is
      // "[Instances.Count] <> 0 OR [SymbolName] = 'Copy 2'".
      if ( FamilySymbolMode )
      {
        if ( chkShowUnusedLuminaires.Checked )
        {
          RecentSymbolCopyNames = new List<string>();
          columnInstance.ClearFilter();
          viewLuminaires.ActiveFilterString = null;
        }
        else
        {
          var sb = new StringBuilder();
          sb.Append( "[Instances.Count] <> 0 " );
          foreach (var symbolName in RecentSymbolCopyNames)
            sb.Append( $"OR [SymbolName] = '{symbolName?.Replace( "'", "''" )}'" );
          viewLuminaires.ActiveFilterString = sb.ToString();
        }
      }
      else
      {
        // Instance records have no unused-type filter, so any filter from the type tab is removed.
        columnInstance.ClearFilter();
        viewLuminaires.ActiveFilterString = null;
      }
    }

    /// <summary>
    /// btnOk has DialogResult OK, so the form closes after this handler once the pending viewer
    /// edits are applied to the selected type.
    /// </summary>
    private void btnOk_Click( object sender, EventArgs e )
    {
      SaveChangesToPreviousSelection();
    }

    /// <summary>
    /// Drops are accepted only on type rows whose light source is photometric. A text payload,
    /// typically a URL, is offered as Link and a file list as All. Any other payload leaves the
    /// effect unchanged.
    /// </summary>
    private void gridLuminaires_DragOver( object sender, DragEventArgs e )
    {
      var symbol = GetDragDropSymbol( e );
      if ( symbol == null )
      {
        e.Effect = DragDropEffects.None;
      }
      else
      {
        if ( symbol.ContainsPhotometricLightSource )
        {
          // The text check comes first, so a payload with both text and files is offered as Link.
          if ( e.Data.GetDataPresent( typeof(string) ) )
          {
            e.Effect = DragDropEffects.Link;
          }
          else if ( e.Data.GetDataPresent( DataFormats.FileDrop ) )
          {
            e.Effect = DragDropEffects.All;
          }
        }
        else
        {
          e.Effect = DragDropEffects.None;
        }
      }
    }

    private void gridLuminaires_DragDrop( object sender, DragEventArgs e )
    {
      var symbol = GetDragDropSymbol( e );
      if ( symbol == null )
      {
        return;
      }

      // The row under the cursor is found again; GetDragDropSymbol already showed it is a type
      // row.
      var rowHandle = GetDragDropRowHandle( e );
      // The drop row is focused first so that FocusedRowChanged makes it SelectedSymbol.
      // OnNewPhotometricFile then loads into that symbol.
      viewLuminaires.FocusedRowHandle = rowHandle;

      // Only the first dropped file is used.
      if ( e.Data.GetData( DataFormats.FileDrop ) is string[] files && files.Count() > 0 )
      {
        DragDropFile( files.First() );
      }
      else
      {
        // The payload is read as a string. A text that is not an absolute URI does nothing.
        var dragLink = ( string )e.Data.GetData( typeof(string) );
        Uri uri = null;
        // Only absolute http, https and file URIs are handled. Other text is ignored without a
        // message.
        if ( Uri.TryCreate( dragLink, UriKind.Absolute, out uri ) )
        {
          if ( uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps )
          {
            DragDropLink( uri );
          }
          else if ( uri.Scheme == Uri.UriSchemeFile )
          {
            // For a file URI the AbsoluteUri string is passed on as the path.
            DragDropFile( uri.AbsoluteUri );
          }
        }
      }
    }

    /// <summary>
    /// Only type rows on the type tab can receive a drop. Group rows (negative handles) and the
    /// instance tab give null.
    /// </summary>
    private LuminaireFamilySymbol GetDragDropSymbol( DragEventArgs e )
    {
      var rowHandle = GetDragDropRowHandle( e );
      if ( rowHandle < 0 ) return null;
      else
      {
        if ( FamilySymbolMode )
        {
          return viewLuminaires.GetRow( rowHandle ) as LuminaireFamilySymbol;
        }
        else
        {
          return null;
        }
      }
    }

    /// <summary>
    /// DragEventArgs carries screen coordinates, so they are converted to grid client coordinates
    /// before hit testing.
    /// </summary>
    private int GetDragDropRowHandle( DragEventArgs e )
    {
      System.Drawing.Point point = new System.Drawing.Point( e.X, e.Y );
      point = grdLuminaires.PointToClient( point );
      global::DevExpress.XtraGrid.Views.BandedGrid.ViewInfo.BandedGridHitInfo hitInfo = viewLuminaires.CalcHitInfo( point );
      return hitInfo.RowHandle;
    }

    /// <summary>
    /// Dropped files are handled like a file chosen in the file dialog.
    /// </summary>
    private void DragDropFile( string filepath )
    {
      OnNewPhotometricFile( filepath );
    }

    /// <summary>
    /// Links whose host equals Instabase.HostName go through the package download; any other http
    /// or https link is downloaded as a single file.
    /// </summary>
    private void DragDropLink( Uri uri )
    {
      if ( uri.Host == Instabase.HostName )
      {
        DragDropInstabase( uri );
      }
      else
      {
        DragDropAnyUrl( uri );
      }
    }

    /// <summary>
    /// Failures are collected into exceptions and logged with ExceptionMode.Log, so the user
    /// gets no dialog. Every file in the package is saved, but only the first one is assigned.
    /// </summary>
    private void DragDropInstabase( Uri uri )
    {
      try
      {
        // A null result is turned into an exception below, so download and parse failures end in
        // the same log entry.
        var dexData = Instabase.GetValrefenDexFromPhotometricFileUrl( uri );
        if ( dexData == null )
        {
          throw new InvalidDataException( "Could not download or parse data from photometric file URL:  " + Environment.NewLine + uri.ToString() );
        }

        if ( dexData.HasErrors )
        {
          throw new InvalidDataException( dexData.ErrorMessage + Environment.NewLine + uri.ToString() );
        }

        if ( dexData.HasPhotometricFiles )
        {
          var saveFolder = ApplicationData.FileSystem.PhotometricDataDownloadedFromInstabaseFolder;
          // The whole package is saved into the downloads folder, which
          // btnDownloadFromInstabaseFolder opens in Explorer.
          dexData.SaveAll( saveFolder );
          // The first file's path is resolved against the save folder, and the file is loaded only
          // if it exists on disk.
          var file = new FileInfo( dexData.PhotometricFiles.First().AbsoluteFilePath( saveFolder.FullName ) );
          if ( file.Exists )
          {
            OnNewPhotometricFile( file.FullName );
          }
          else
          {
            throw new FileNotFoundException( file.FullName + Environment.NewLine + uri.ToString() );
          }
        }
        else
        {
          throw new InvalidDataException( "URL contained no photometric files:  " + Environment.NewLine + uri.ToString() );
        }
      }
      catch (Exception ex)
      {
        ex.Log( ExceptionMode.Log, "Could not drag-drop from Instabase to Luminaire Manager." );
      }
    }

    /// <summary>
    /// The download goes to a temp path that keeps the URL's file name, which lets the loader see
    /// the original extension. The temp path is cleaned up only after a successful download.
    /// </summary>
    private void DragDropAnyUrl( Uri uri )
    {
      var file = PhotometricData.CreateTempPathWithOriginalFileName( Path.GetFileName( uri.AbsolutePath ) );
      // When DownloadFileSynchronous returns false, nothing is loaded and no message is shown.
      if ( uri.AbsoluteUri.DownloadFileSynchronous( file.FullName ) )
      {
        OnNewPhotometricFile( file.FullName );
        PhotometricData.CleanupTempPath( file );
      }
    }

    /// <summary>
    /// The dictionary is keyed by type UniqueId, so types reached through several instances or
    /// shared parents and children appear once.
    /// </summary>
    private List<LuminaireFamilySymbol> GetSelectedLuminaireSymbols( List<Element> elements )
    {
      var ret = new Dictionary<string, LuminaireFamilySymbol>();
      if ( elements != null )
      {
        foreach ( var e in elements )
        {
          if ( LuminaireFamilyInstance.IsLuminaireFamilyInstance( e ) )
          {
            var instance = new LuminaireFamilyInstance( e );
            // Writing by UniqueId overwrites earlier entries, so a type seen again is kept once.
            ret[instance.Symbol.Symbol.UniqueId] = instance.Symbol;

            foreach ( var child in instance.SharedChildLuminaireInstances )
              ret[child.Symbol.Symbol.UniqueId] = child.Symbol;

            foreach ( var parent in instance.SharedParentLuminaireInstances )
              ret[parent.Symbol.Symbol.UniqueId] = parent.Symbol;
          }
        }
      }
      return ret.Values.ToList();
    }

    /// <summary>
    /// Unlike the type list this one is not deduplicated here; AddValrefen handles the nested
    /// instances.
    /// </summary>
    private List<LuminaireFamilyInstance> GetSelectedLuminaireInstances( List<Element> elements )
    {
      // Selection order is kept: each instance comes before its shared children and parents.
      var ret = new List<LuminaireFamilyInstance>();
      if ( elements != null )
      {
        foreach ( var e in elements )
        {
          if ( LuminaireFamilyInstance.IsLuminaireFamilyInstance( e ) )
          {
            var instance = new LuminaireFamilyInstance( e );
            ret.Add( instance );
            ret.AddValrefen( instance.SharedChildLuminaireInstances );
            ret.AddValrefen( instance.SharedParentLuminaireInstances );
          }
        }
      }
      return ret;
    }

    /// <summary>
    /// The selected-only button is a checked tool button; its state is read each time the lists are
    /// rebuilt.
    /// </summary>
    private bool ShowSelectedLuminairesOnly => chkShowSelectedLuminaires.Checked;

    /// <summary>
    /// Every cache is dropped so the lists rebuild with or without the selection filter. If the
    /// filtered lists would be empty, the getters fall back to the whole document.
    /// </summary>
    private void chkShowSelectedLuminaires_CheckedChanged( object sender, EventArgs e )
    {
      // Returns during Initialize, where the Checked state is set before the first ChangeView.
      if ( !Initialized ) return;
      // Both selections are captured first, because ChangeView sets them to null.
      var symbol = SelectedSymbol;
      var record = SelectedRecord;
      _Symbols = null;
      _Instances = null;
      _Sources = null;
      _DistinctSources = null;
      _IdenticalInstanceCounts = null;

      ChangeView();
      // The grid is walked in visible order, and negative handles (group rows) are skipped. The
      // previous row is refocused by UniqueId, plus the source index on the instance tab, because
      // the rebuilt lists hold new wrapper objects.
      if ( symbol != null || record != null )
      {
        // Example: if the old record no longer appears in the rebuilt lists, the walk reaches
        // InvalidRowHandle and focus stays where ChangeView put it.
        var i = 0;
        var rowHandle = viewLuminaires.GetVisibleRowHandle( i );
        while ( rowHandle != GridControl.InvalidRowHandle )
        {
          if ( rowHandle >= 0 )
          {
            if ( FamilySymbolMode )
            {
              // The cast relies on the bound list, which in this mode holds only types.
              var grdSymbol = ( LuminaireFamilySymbol )viewLuminaires.GetRow( rowHandle );
              if ( ( grdSymbol.Symbol.UniqueId ?? "" ) == ( symbol.Symbol.UniqueId ?? "" ) )
              {
                viewLuminaires.FocusedRowHandle = rowHandle;
                break;
              }
            }
            else
            {
              var grdRecord = ( FbxInstanceLightSourceRecord )viewLuminaires.GetRow( rowHandle );
              if ( ( grdRecord.Instance.Instance.UniqueId ?? "" ) == ( record.Instance.Instance.UniqueId ?? "" ) && grdRecord.SourceIndex == record.SourceIndex )
              {
                viewLuminaires.FocusedRowHandle = rowHandle;
                break;
              }
            }
          }
          // GetNextVisibleRow moves the visible index forward; the handle for that index is
          // fetched again before the next check.
          i = viewLuminaires.GetNextVisibleRow( i );
          rowHandle = viewLuminaires.GetVisibleRowHandle( i );
        }
      }
    }

    private void btnPhotometricInstabase_ButtonClick( object sender, EventArgs e )
    {
      // The split button's main part calls Instabase.Launch with false; the "Reset Instabase" menu
      // item calls it with true.
      Instabase.Launch( ApplicationData.License.InstabaseId, false );
    }

    private void ValrefenToolStripMenuItem1_Click( object sender, EventArgs e )
    {
      Instabase.Launch( ApplicationData.License.InstabaseId, true );
    }

    private void btnDownloadFromInstabaseFolder_Click( object sender, EventArgs e )
    {
      // Opens the folder where Instabase packages are saved by DragDropInstabase.
      Process.Start( "Explorer.exe", ApplicationData.FileSystem.PhotometricDataDownloadedFromInstabaseFolder.FullName );
    }

    /// <summary>
    /// Disposes the designer container, which holds ToolTipController1, before the base form
    /// disposes.
    /// </summary>
    [DebuggerNonUserCode]
    protected override void Dispose( bool disposing )
    {
      try
      {
        if ( disposing && components != null )
        {
          components.Dispose();
        }
      }
      finally
      {
        base.Dispose( disposing );
      }
    }

    /// <summary>
    /// Designer container; ToolTipController1 is created in it, so Dispose releases it.
    /// </summary>
    private System.ComponentModel.IContainer components;
    internal System.Windows.Forms.Button btnOk;
    internal System.Windows.Forms.Button btnCancel;
    internal global::Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
    internal DevExpress.XtraGrid.GridControl grdLuminaires;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridView viewLuminaires;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn columnFamily;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn columnSymbol;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn columnLightSourceDistribution;
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn columnLightSourceShape;
    /// <summary>
    /// One column with two roles: Instances.Count on the type tab and GroupKey on the instance tab.
    /// ChangeView switches its FieldName, and its custom sort mode routes sorting to
    /// viewLuminaires_CustomColumnSort.
    /// </summary>
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn columnInstance;
    /// <summary>
    /// Bound to UserApproved. viewLuminaires_CustomRowCellEdit swaps its editor per type, between
    /// RepositoryItemCheckEdit1 and RepositoryItemCheckEdit3.
    /// </summary>
    internal DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn columnLightSourceIsValid;
    internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit1;
    internal global::Valrefen.Revit.PhotometricDataViewer PhotometricDataViewer1;
    internal System.Windows.Forms.TabControl tabView;
    internal System.Windows.Forms.TabPage tabFamilyTypes;
    internal System.Windows.Forms.TabPage tabFamilyInstances;
    internal DevExpress.XtraGrid.Views.BandedGrid.GridBand bandLuminaire;
    internal DevExpress.XtraGrid.Views.BandedGrid.GridBand bandLightSource;
    internal System.Windows.Forms.Label Label1;
    internal System.Windows.Forms.Label Label2;
    internal System.Windows.Forms.Label Label3;
    internal System.Windows.Forms.Label Label4;
    internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit RepositoryItemButtonEdit1;
    internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit2;
    /// <summary>
    /// Help editors for the distribution column. viewLuminaires_CustomRowCellEdit chooses one of
    /// them per type row.
    /// </summary>
    internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnNoLightSourceHelp;
    internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnWrongLightSourceHelp;
    internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnInvalidLightSourceHelp;
    internal System.Windows.Forms.ToolStrip ToolStrip1;
    internal global::Valrefen.UI.ValrefenToolStripButton chkShowUnusedLuminaires;
    internal global::Valrefen.UI.ValrefenToolStripButton chkShowSelectedLuminaires;
    internal global::Valrefen.UI.ValrefenToolStripSplitButton btnPhotometricInstabase;
    internal global::Valrefen.UI.ValrefenToolStripMenuItem btnDownloadFromInstabaseFolder;
    internal global::Valrefen.UI.ValrefenToolStripMenuItem ValrefenToolStripMenuItem1;
    internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnUnsupportedLightSource;
    internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit3;
    /// <summary>
    /// The type column's editor. Its three buttons are shown only on the focused row, and their
    /// indices drive btnCopyRenameDelete_ButtonClick.
    /// </summary>
    internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnCopyRenameDelete;
    internal DevExpress.Utils.ToolTipController ToolTipController1;

    /// <summary>
    /// Designer-built layout. Each control's events are attached where the control is created, and
    /// the DevExpress items are set up between BeginInit and EndInit. The view sorts by type and
    /// then family, groups expand automatically, and the auto-filter row is shown.
    /// </summary>
    [DebuggerStepThrough]
    private void InitializeComponent()
    {
      components = new System.ComponentModel.Container();
      var editorButtonImageOptions1 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject1 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject2 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject3 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject4 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions2 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject5 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject6 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject7 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject8 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions3 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject9 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject10 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject11 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject12 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions4 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject13 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject14 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject15 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject16 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions5 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject17 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject18 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject19 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject20 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions6 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject21 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject22 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject23 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject24 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions7 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject25 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject26 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject27 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject28 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions8 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject29 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject30 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject31 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject32 = new DevExpress.Utils.SerializableAppearanceObject();
      var editorButtonImageOptions9 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
      var serializableAppearanceObject33 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject34 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject35 = new DevExpress.Utils.SerializableAppearanceObject();
      var serializableAppearanceObject36 = new DevExpress.Utils.SerializableAppearanceObject();
      var resources = new System.ComponentModel.ComponentResourceManager( typeof( LuminaireManagerForm ) );
      RepositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
      btnOk = new System.Windows.Forms.Button();
      btnOk.Click += btnOk_Click;
      btnCancel = new System.Windows.Forms.Button();
      ValrefenHelpButton1 = new global::Valrefen.UI.ValrefenHelpButton();
      grdLuminaires = new DevExpress.XtraGrid.GridControl();
      grdLuminaires.MouseMove += viewLuminaires_MouseMove;
      grdLuminaires.DragOver += gridLuminaires_DragOver;
      grdLuminaires.DragDrop += gridLuminaires_DragDrop;
      viewLuminaires = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridView();
      viewLuminaires.CustomColumnDisplayText += viewLuminaires_CustomColumnDisplayText;
      viewLuminaires.CustomColumnSort += viewLuminaires_CustomColumnSort;
      viewLuminaires.CustomDrawGroupRow += viewLuminaires_CustomDrawGroupRow;
      viewLuminaires.CustomRowCellEdit += viewLuminaires_CustomRowCellEdit;
      viewLuminaires.CustomDrawColumnHeader += viewLuminaires_CustomDrawColumnHeader;
      viewLuminaires.FocusedRowChanged += viewLuminaires_FocusedRowChanged;
      bandLuminaire = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
      columnFamily = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
      columnSymbol = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
      btnCopyRenameDelete = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
      btnCopyRenameDelete.ButtonClick += btnCopyRenameDelete_ButtonClick;
      columnInstance = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
      bandLightSource = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
      columnLightSourceIsValid = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
      columnLightSourceDistribution = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
      columnLightSourceShape = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
      RepositoryItemButtonEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
      RepositoryItemButtonEdit1.ButtonClick += RepositoryItemButtonEdit1_ButtonClick;
      RepositoryItemCheckEdit2 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
      btnNoLightSourceHelp = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
      btnNoLightSourceHelp.ButtonClick += btnNoLightSourceHelp_ButtonClick;
      btnWrongLightSourceHelp = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
      btnWrongLightSourceHelp.ButtonClick += btnWrongLightSourceHelp_ButtonClick;
      btnInvalidLightSourceHelp = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
      btnInvalidLightSourceHelp.ButtonClick += btnInvalidLightSourceHelp_ButtonClick;
      btnUnsupportedLightSource = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
      btnUnsupportedLightSource.ButtonClick += btnUnsupportedLightSourceHelp_ButtonClick;
      RepositoryItemCheckEdit3 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
      PhotometricDataViewer1 = new global::Valrefen.Revit.PhotometricDataViewer();
      PhotometricDataViewer1.SourceDefinitionChanged += PhotometricDataViewer1_SourceeDefinitionChanged;
      PhotometricDataViewer1.NewPhotometricFile += PhotometricDataViewer1_NewPhotometricFile;
      tabView = new System.Windows.Forms.TabControl();
      tabView.SelectedIndexChanged += tabView_SelectedIndexChanged;
      tabFamilyTypes = new System.Windows.Forms.TabPage();
      tabFamilyInstances = new System.Windows.Forms.TabPage();
      Label1 = new System.Windows.Forms.Label();
      Label2 = new System.Windows.Forms.Label();
      Label3 = new System.Windows.Forms.Label();
      Label4 = new System.Windows.Forms.Label();
      ToolStrip1 = new System.Windows.Forms.ToolStrip();
      chkShowUnusedLuminaires = new global::Valrefen.UI.ValrefenToolStripButton();
      chkShowUnusedLuminaires.CheckedChanged += chkShowUnusedLuminaires_CheckedChanged;
      chkShowSelectedLuminaires = new global::Valrefen.UI.ValrefenToolStripButton();
      chkShowSelectedLuminaires.CheckedChanged += chkShowSelectedLuminaires_CheckedChanged;
      btnPhotometricInstabase = new global::Valrefen.UI.ValrefenToolStripSplitButton();
      btnPhotometricInstabase.ButtonClick += btnPhotometricInstabase_ButtonClick;
      btnDownloadFromInstabaseFolder = new global::Valrefen.UI.ValrefenToolStripMenuItem();
      btnDownloadFromInstabaseFolder.Click += btnDownloadFromInstabaseFolder_Click;
      ValrefenToolStripMenuItem1 = new global::Valrefen.UI.ValrefenToolStripMenuItem();
      ValrefenToolStripMenuItem1.Click += ValrefenToolStripMenuItem1_Click;
      ToolTipController1 = new DevExpress.Utils.ToolTipController( components );
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemCheckEdit1 ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )grdLuminaires ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )viewLuminaires ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )btnCopyRenameDelete ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemButtonEdit1 ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemCheckEdit2 ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )btnNoLightSourceHelp ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )btnWrongLightSourceHelp ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )btnInvalidLightSourceHelp ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )btnUnsupportedLightSource ).BeginInit();
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemCheckEdit3 ).BeginInit();
      tabView.SuspendLayout();
      ToolStrip1.SuspendLayout();
      SuspendLayout();
      //
      // RepositoryItemCheckEdit1
      //
      RepositoryItemCheckEdit1.AllowFocused = false;
      RepositoryItemCheckEdit1.AutoHeight = false;
      RepositoryItemCheckEdit1.Caption = "Check";
      RepositoryItemCheckEdit1.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.UserDefined;
      RepositoryItemCheckEdit1.ImageOptions.ImageChecked = global::ElumTools.Properties.Resources.PhotometricWeb_Small_withCheckNE;
      RepositoryItemCheckEdit1.ImageOptions.ImageUnchecked = global::ElumTools.Properties.Resources.PhotometricWeb_Small;
      RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1";
      //
      // btnOk
      //
      btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
      btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
      btnOk.Location = new System.Drawing.Point( 737, 727 );
      btnOk.Margin = new System.Windows.Forms.Padding( 3, 9, 3, 3 );
      btnOk.Name = "btnOk";
      btnOk.Size = new System.Drawing.Size( 75, 23 );
      btnOk.TabIndex = 14;
      btnOk.Text = "Ok";
      btnOk.UseVisualStyleBackColor = true;
      //
      // btnCancel
      //
      btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
      btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      btnCancel.Location = new System.Drawing.Point( 818, 727 );
      btnCancel.Margin = new System.Windows.Forms.Padding( 3, 9, 3, 3 );
      btnCancel.Name = "btnCancel";
      btnCancel.Size = new System.Drawing.Size( 75, 23 );
      btnCancel.TabIndex = 13;
      btnCancel.Text = "Cancel";
      btnCancel.UseVisualStyleBackColor = true;
      //
      // ValrefenHelpButton1
      //
      ValrefenHelpButton1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
      ValrefenHelpButton1.AutoSize = true;
      ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
      ValrefenHelpButton1.Location = new System.Drawing.Point( 899, 727 );
      ValrefenHelpButton1.Margin = new System.Windows.Forms.Padding( 3, 9, 3, 3 );
      ValrefenHelpButton1.Name = "ValrefenHelpButton1";
      ValrefenHelpButton1.ShowParentFormHelp = true;
      ValrefenHelpButton1.Size = new System.Drawing.Size( 23, 23 );
      ValrefenHelpButton1.TabIndex = 18;
      //
      // grdLuminaires
      //
      grdLuminaires.AllowDrop = true;
      grdLuminaires.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      grdLuminaires.Cursor = System.Windows.Forms.Cursors.Default;
      grdLuminaires.Location = new System.Drawing.Point( 12, 79 );
      grdLuminaires.LookAndFeel.SkinName = "Office 2010 Silver";
      grdLuminaires.LookAndFeel.UseDefaultLookAndFeel = false;
      grdLuminaires.MainView = viewLuminaires;
      grdLuminaires.Margin = new System.Windows.Forms.Padding( 3, 0, 3, 3 );
      grdLuminaires.Name = "grdLuminaires";
      grdLuminaires.RepositoryItems.AddRange( new DevExpress.XtraEditors.Repository.RepositoryItem[] { RepositoryItemButtonEdit1, RepositoryItemCheckEdit1, RepositoryItemCheckEdit2, btnNoLightSourceHelp, btnWrongLightSourceHelp, btnInvalidLightSourceHelp, btnUnsupportedLightSource, RepositoryItemCheckEdit3, btnCopyRenameDelete } );
      grdLuminaires.Size = new System.Drawing.Size( 529, 636 );
      grdLuminaires.TabIndex = 19;
      grdLuminaires.ViewCollection.AddRange( new DevExpress.XtraGrid.Views.Base.BaseView[] { viewLuminaires } );
      //
      // viewLuminaires
      //
      viewLuminaires.Appearance.FocusedRow.BackColor = System.Drawing.Color.Black;
      viewLuminaires.Appearance.FocusedRow.ForeColor = System.Drawing.Color.White;
      viewLuminaires.Appearance.FocusedRow.Options.UseBackColor = true;
      viewLuminaires.Appearance.FocusedRow.Options.UseForeColor = true;
      viewLuminaires.Appearance.GroupRow.BackColor = System.Drawing.SystemColors.Control;
      viewLuminaires.Appearance.GroupRow.BackColor2 = System.Drawing.SystemColors.Control;
      viewLuminaires.Appearance.GroupRow.Options.UseBackColor = true;
      viewLuminaires.Appearance.HideSelectionRow.BackColor = System.Drawing.Color.Black;
      viewLuminaires.Appearance.HideSelectionRow.ForeColor = System.Drawing.Color.White;
      viewLuminaires.Appearance.HideSelectionRow.Options.UseBackColor = true;
      viewLuminaires.Appearance.HideSelectionRow.Options.UseForeColor = true;
      viewLuminaires.Appearance.SelectedRow.BackColor = System.Drawing.Color.Black;
      viewLuminaires.Appearance.SelectedRow.ForeColor = System.Drawing.Color.White;
      viewLuminaires.Appearance.SelectedRow.Options.UseBackColor = true;
      viewLuminaires.Appearance.SelectedRow.Options.UseForeColor = true;
      viewLuminaires.Bands.AddRange( new DevExpress.XtraGrid.Views.BandedGrid.GridBand[] { bandLuminaire, bandLightSource } );
      viewLuminaires.Columns.AddRange( new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn[] { columnFamily, columnSymbol, columnInstance, columnLightSourceIsValid, columnLightSourceDistribution, columnLightSourceShape } );
      viewLuminaires.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None;
      viewLuminaires.GridControl = grdLuminaires;
      viewLuminaires.GroupFormat = "{0}:  [#image]{1} {2}";
      viewLuminaires.IndicatorWidth = 30;
      viewLuminaires.Name = "viewLuminaires";
      viewLuminaires.OptionsBehavior.AutoExpandAllGroups = true;
      viewLuminaires.OptionsSelection.EnableAppearanceFocusedCell = false;
      viewLuminaires.OptionsView.ShowAutoFilterRow = true;
      viewLuminaires.OptionsView.ShowGroupPanel = false;
      viewLuminaires.SortInfo.AddRange( new DevExpress.XtraGrid.Columns.GridColumnSortInfo[] {
        new DevExpress.XtraGrid.Columns.GridColumnSortInfo( columnSymbol, DevExpress.Data.ColumnSortOrder.Ascending ),
        new DevExpress.XtraGrid.Columns.GridColumnSortInfo( columnFamily, DevExpress.Data.ColumnSortOrder.Ascending ) } );
      //
      // bandLuminaire
      //
      bandLuminaire.Caption = "Luminaire";
      bandLuminaire.Columns.Add( columnFamily );
      bandLuminaire.Columns.Add( columnSymbol );
      bandLuminaire.Columns.Add( columnInstance );
      bandLuminaire.Name = "bandLuminaire";
      bandLuminaire.VisibleIndex = 0;
      bandLuminaire.Width = 309;
      //
      // columnFamily
      //
      columnFamily.Caption = "Family";
      columnFamily.FieldName = "FamilyName";
      columnFamily.Name = "columnFamily";
      columnFamily.OptionsColumn.AllowEdit = false;
      columnFamily.OptionsColumn.ReadOnly = true;
      columnFamily.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
      columnFamily.Visible = true;
      columnFamily.Width = 131;
      //
      // columnSymbol
      //
      columnSymbol.Caption = "Type";
      columnSymbol.ColumnEdit = btnCopyRenameDelete;
      columnSymbol.FieldName = "SymbolName";
      columnSymbol.Name = "columnSymbol";
      columnSymbol.OptionsColumn.ReadOnly = true;
      columnSymbol.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
      columnSymbol.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedRow;
      columnSymbol.Visible = true;
      columnSymbol.Width = 123;
      //
      // btnCopyRenameDelete
      //
      btnCopyRenameDelete.AutoHeight = false;
      editorButtonImageOptions1.Image = global::ElumTools.Properties.Resources.CopyItem;
      editorButtonImageOptions2.Image = global::ElumTools.Properties.Resources.RenameItem;
      editorButtonImageOptions3.Image = global::ElumTools.Properties.Resources.RemoveItem;
      btnCopyRenameDelete.Buttons.AddRange( new DevExpress.XtraEditors.Controls.EditorButton[] {
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions1, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject1, serializableAppearanceObject2, serializableAppearanceObject3, serializableAppearanceObject4, "Duplicate Type", null, null, DevExpress.Utils.ToolTipAnchor.Default ),
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions2, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject5, serializableAppearanceObject6, serializableAppearanceObject7, serializableAppearanceObject8, "Rename Type", null, null, DevExpress.Utils.ToolTipAnchor.Default ),
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions3, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject9, serializableAppearanceObject10, serializableAppearanceObject11, serializableAppearanceObject12, "Delete Type", null, null, DevExpress.Utils.ToolTipAnchor.Default ) } );
      btnCopyRenameDelete.Name = "btnCopyRenameDelete";
      //
      // columnInstance
      //
      columnInstance.AppearanceCell.Options.UseTextOptions = true;
      columnInstance.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
      columnInstance.AppearanceHeader.Options.UseTextOptions = true;
      columnInstance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
      columnInstance.Caption = "Instances";
      columnInstance.FieldName = "Instances.Count";
      columnInstance.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.DisplayText;
      columnInstance.Name = "columnInstance";
      columnInstance.OptionsColumn.AllowEdit = false;
      columnInstance.OptionsColumn.FixedWidth = true;
      columnInstance.OptionsColumn.ReadOnly = true;
      columnInstance.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
      columnInstance.SortMode = DevExpress.XtraGrid.ColumnSortMode.Custom;
      columnInstance.Visible = true;
      columnInstance.Width = 55;
      //
      // bandLightSource
      //
      bandLightSource.Caption = "Light Source";
      bandLightSource.Columns.Add( columnLightSourceIsValid );
      bandLightSource.Columns.Add( columnLightSourceDistribution );
      bandLightSource.Columns.Add( columnLightSourceShape );
      bandLightSource.Name = "bandLightSource";
      bandLightSource.VisibleIndex = 1;
      bandLightSource.Width = 188;
      //
      // columnLightSourceIsValid
      //
      columnLightSourceIsValid.Caption = " ";
      columnLightSourceIsValid.ColumnEdit = RepositoryItemCheckEdit1;
      columnLightSourceIsValid.FieldName = "UserApproved";
      columnLightSourceIsValid.Name = "columnLightSourceIsValid";
      columnLightSourceIsValid.OptionsColumn.FixedWidth = true;
      columnLightSourceIsValid.Visible = true;
      columnLightSourceIsValid.Width = 23;
      //
      // columnLightSourceDistribution
      //
      columnLightSourceDistribution.Caption = "Distribution";
      columnLightSourceDistribution.FieldName = "LightSourceDistribution";
      columnLightSourceDistribution.Name = "columnLightSourceDistribution";
      columnLightSourceDistribution.OptionsColumn.ReadOnly = true;
      columnLightSourceDistribution.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
      columnLightSourceDistribution.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedRow;
      columnLightSourceDistribution.Visible = true;
      columnLightSourceDistribution.Width = 165;
      //
      // columnLightSourceShape
      //
      columnLightSourceShape.Caption = "Shape";
      columnLightSourceShape.FieldName = "LightSourceShape";
      columnLightSourceShape.Name = "columnLightSourceShape";
      columnLightSourceShape.OptionsColumn.AllowEdit = false;
      columnLightSourceShape.OptionsColumn.ReadOnly = true;
      columnLightSourceShape.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
      columnLightSourceShape.Width = 29;
      //
      // RepositoryItemButtonEdit1
      //
      RepositoryItemButtonEdit1.AutoHeight = false;
      editorButtonImageOptions4.Image = global::ElumTools.Properties.Resources.LuminaireOpenDownloadedFromInstabaseFolderCommand_Small;
      RepositoryItemButtonEdit1.Buttons.AddRange( new DevExpress.XtraEditors.Controls.EditorButton[] {
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions4, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject13, serializableAppearanceObject14, serializableAppearanceObject15, serializableAppearanceObject16, "Select Photometric File...", null, null, DevExpress.Utils.ToolTipAnchor.Default ) } );
      RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1";
      //
      // RepositoryItemCheckEdit2
      //
      RepositoryItemCheckEdit2.AutoHeight = false;
      RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2";
      //
      // btnNoLightSourceHelp
      //
      btnNoLightSourceHelp.AutoHeight = false;
      editorButtonImageOptions5.Image = global::ElumTools.Properties.Resources.HelpCommand_Small;
      btnNoLightSourceHelp.Buttons.AddRange( new DevExpress.XtraEditors.Controls.EditorButton[] {
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions5, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject17, serializableAppearanceObject18, serializableAppearanceObject19, serializableAppearanceObject20, "", null, null, DevExpress.Utils.ToolTipAnchor.Default ) } );
      btnNoLightSourceHelp.Name = "btnNoLightSourceHelp";
      //
      // btnWrongLightSourceHelp
      //
      btnWrongLightSourceHelp.AutoHeight = false;
      editorButtonImageOptions6.Image = global::ElumTools.Properties.Resources.HelpCommand_Small;
      btnWrongLightSourceHelp.Buttons.AddRange( new DevExpress.XtraEditors.Controls.EditorButton[] {
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions6, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject21, serializableAppearanceObject22, serializableAppearanceObject23, serializableAppearanceObject24, "", null, null, DevExpress.Utils.ToolTipAnchor.Default ) } );
      btnWrongLightSourceHelp.Name = "btnWrongLightSourceHelp";
      //
      // btnInvalidLightSourceHelp
      //
      btnInvalidLightSourceHelp.AutoHeight = false;
      editorButtonImageOptions7.Image = global::ElumTools.Properties.Resources.LuminaireOpenDownloadedFromInstabaseFolderCommand_Small;
      editorButtonImageOptions8.Image = global::ElumTools.Properties.Resources.HelpCommand_Small;
      btnInvalidLightSourceHelp.Buttons.AddRange( new DevExpress.XtraEditors.Controls.EditorButton[] {
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions7, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject25, serializableAppearanceObject26, serializableAppearanceObject27, serializableAppearanceObject28, "Load File", null, null, DevExpress.Utils.ToolTipAnchor.Default ),
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions8, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject29, serializableAppearanceObject30, serializableAppearanceObject31, serializableAppearanceObject32, "", null, null, DevExpress.Utils.ToolTipAnchor.Default ) } );
      btnInvalidLightSourceHelp.Name = "btnInvalidLightSourceHelp";
      //
      // btnUnsupportedLightSource
      //
      btnUnsupportedLightSource.AutoHeight = false;
      editorButtonImageOptions9.Image = global::ElumTools.Properties.Resources.HelpCommand_Small;
      btnUnsupportedLightSource.Buttons.AddRange( new DevExpress.XtraEditors.Controls.EditorButton[] {
        new DevExpress.XtraEditors.Controls.EditorButton( DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions9, new DevExpress.Utils.KeyShortcut( System.Windows.Forms.Keys.None ), serializableAppearanceObject33, serializableAppearanceObject34, serializableAppearanceObject35, serializableAppearanceObject36, "", null, null, DevExpress.Utils.ToolTipAnchor.Default ) } );
      btnUnsupportedLightSource.Name = "btnUnsupportedLightSource";
      //
      // RepositoryItemCheckEdit3
      //
      RepositoryItemCheckEdit3.AutoHeight = false;
      RepositoryItemCheckEdit3.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.UserDefined;
      RepositoryItemCheckEdit3.ImageOptions.ImageChecked = global::ElumTools.Properties.Resources.ApprovedNoPhotometry_Small;
      RepositoryItemCheckEdit3.ImageOptions.ImageUnchecked = global::ElumTools.Properties.Resources.NoPhotometry_Small;
      RepositoryItemCheckEdit3.Name = "RepositoryItemCheckEdit3";
      //
      // PhotometricDataViewer1
      //
      PhotometricDataViewer1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
      PhotometricDataViewer1.DisplayUnits = global::Valrefen.Core.Units.Feet;
      PhotometricDataViewer1.Location = new System.Drawing.Point( 547, 34 );
      PhotometricDataViewer1.MinimumSize = new System.Drawing.Size( 375, 540 );
      PhotometricDataViewer1.Name = "PhotometricDataViewer1";
      PhotometricDataViewer1.Size = new System.Drawing.Size( 375, 681 );
      PhotometricDataViewer1.TabIndex = 22;
      //
      // tabView
      //
      tabView.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      tabView.Controls.Add( tabFamilyTypes );
      tabView.Controls.Add( tabFamilyInstances );
      tabView.ItemSize = new System.Drawing.Size( 73, 42 );
      tabView.Location = new System.Drawing.Point( 12, 34 );
      tabView.Margin = new System.Windows.Forms.Padding( 3, 3, 2, 0 );
      tabView.Name = "tabView";
      tabView.Padding = new System.Drawing.Point( 12, 3 );
      tabView.SelectedIndex = 0;
      tabView.Size = new System.Drawing.Size( 529, 59 );
      tabView.TabIndex = 24;
      //
      // tabFamilyTypes
      //
      tabFamilyTypes.Location = new System.Drawing.Point( 4, 46 );
      tabFamilyTypes.Name = "tabFamilyTypes";
      tabFamilyTypes.Padding = new System.Windows.Forms.Padding( 3 );
      tabFamilyTypes.Size = new System.Drawing.Size( 521, 9 );
      tabFamilyTypes.TabIndex = 0;
      tabFamilyTypes.Text = "Family Types";
      tabFamilyTypes.UseVisualStyleBackColor = true;
      //
      // tabFamilyInstances
      //
      tabFamilyInstances.Location = new System.Drawing.Point( 4, 46 );
      tabFamilyInstances.Name = "tabFamilyInstances";
      tabFamilyInstances.Padding = new System.Windows.Forms.Padding( 3 );
      tabFamilyInstances.Size = new System.Drawing.Size( 521, 9 );
      tabFamilyInstances.TabIndex = 1;
      tabFamilyInstances.Text = "Instances";
      tabFamilyInstances.UseVisualStyleBackColor = true;
      //
      // Label1
      //
      Label1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      Label1.AutoSize = true;
      Label1.Location = new System.Drawing.Point( 105, 722 );
      Label1.Margin = new System.Windows.Forms.Padding( 9, 0, 3, 0 );
      Label1.Name = "Label1";
      Label1.Size = new System.Drawing.Size( 281, 13 );
      Label1.TabIndex = 25;
      Label1.Text = "Shows the (one and only) light source for each family type.";
      Label1.Visible = false;
      //
      // Label2
      //
      Label2.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      Label2.AutoSize = true;
      Label2.Location = new System.Drawing.Point( 105, 741 );
      Label2.Name = "Label2";
      Label2.Size = new System.Drawing.Size( 474, 13 );
      Label2.TabIndex = 26;
      Label2.Text = "Shows the light sources for each family instance including nested sources (shared and non-shared).";
      Label2.Visible = false;
      //
      // Label3
      //
      Label3.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      Label3.AutoSize = true;
      Label3.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0 );
      Label3.Location = new System.Drawing.Point( 13, 722 );
      Label3.Margin = new System.Windows.Forms.Padding( 3 );
      Label3.Name = "Label3";
      Label3.Size = new System.Drawing.Size( 80, 13 );
      Label3.TabIndex = 27;
      Label3.Text = "Family Types";
      Label3.Visible = false;
      //
      // Label4
      //
      Label4.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      Label4.AutoSize = true;
      Label4.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0 );
      Label4.Location = new System.Drawing.Point( 13, 741 );
      Label4.Margin = new System.Windows.Forms.Padding( 3 );
      Label4.Name = "Label4";
      Label4.Size = new System.Drawing.Size( 62, 13 );
      Label4.TabIndex = 28;
      Label4.Text = "Instances";
      Label4.Visible = false;
      //
      // ToolStrip1
      //
      ToolStrip1.Items.AddRange( new System.Windows.Forms.ToolStripItem[] { chkShowUnusedLuminaires, chkShowSelectedLuminaires, btnPhotometricInstabase } );
      ToolStrip1.Location = new System.Drawing.Point( 0, 0 );
      ToolStrip1.Margin = new System.Windows.Forms.Padding( 0, 0, 0, 6 );
      ToolStrip1.Name = "ToolStrip1";
      ToolStrip1.Size = new System.Drawing.Size( 934, 25 );
      ToolStrip1.TabIndex = 29;
      ToolStrip1.Text = "ToolStrip1";
      //
      // chkShowUnusedLuminaires
      //
      chkShowUnusedLuminaires.AutoSize = false;
      chkShowUnusedLuminaires.CheckOnClick = true;
      chkShowUnusedLuminaires.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      chkShowUnusedLuminaires.Image = ( System.Drawing.Image )resources.GetObject( "chkShowUnusedLuminaires.Image" );
      chkShowUnusedLuminaires.ImageTransparentColor = System.Drawing.Color.Magenta;
      chkShowUnusedLuminaires.Margin = new System.Windows.Forms.Padding( 4, 1, 4, 2 );
      chkShowUnusedLuminaires.Name = "chkShowUnusedLuminaires";
      chkShowUnusedLuminaires.Size = new System.Drawing.Size( 171, 22 );
      chkShowUnusedLuminaires.Text = "Show Unused Luminaire Types";
      //
      // chkShowSelectedLuminaires
      //
      chkShowSelectedLuminaires.AutoSize = false;
      chkShowSelectedLuminaires.CheckOnClick = true;
      chkShowSelectedLuminaires.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
      chkShowSelectedLuminaires.Image = ( System.Drawing.Image )resources.GetObject( "chkShowSelectedLuminaires.Image" );
      chkShowSelectedLuminaires.ImageTransparentColor = System.Drawing.Color.Magenta;
      chkShowSelectedLuminaires.Margin = new System.Windows.Forms.Padding( 4, 1, 4, 2 );
      chkShowSelectedLuminaires.Name = "chkShowSelectedLuminaires";
      chkShowSelectedLuminaires.Size = new System.Drawing.Size( 176, 22 );
      chkShowSelectedLuminaires.Text = "Show Selected Luminaires Only";
      //
      // btnPhotometricInstabase
      //
      btnPhotometricInstabase.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
      btnPhotometricInstabase.ButtonMode = global::Valrefen.UI.ValrefenToolStripSplitButton.Mode.Normal;
      btnPhotometricInstabase.Checked = false;
      btnPhotometricInstabase.DropDownItems.AddRange( new System.Windows.Forms.ToolStripItem[] { btnDownloadFromInstabaseFolder, ValrefenToolStripMenuItem1 } );
      btnPhotometricInstabase.HighResolutionImage = global::ElumTools.Properties.Resources.LuminaireInstabaseCommand_Large;
      btnPhotometricInstabase.Image = global::ElumTools.Properties.Resources.LuminaireInstabaseCommand_Small;
      btnPhotometricInstabase.ImageTransparentColor = System.Drawing.Color.Magenta;
      btnPhotometricInstabase.Name = "btnPhotometricInstabase";
      btnPhotometricInstabase.Size = new System.Drawing.Size( 157, 22 );
      btnPhotometricInstabase.SyncronizeImage = false;
      btnPhotometricInstabase.SyncronizeText = false;
      btnPhotometricInstabase.Text = "Photometric Instabase";
      btnPhotometricInstabase.ToolTipText = "Photometric Instabase";
      //
      // btnDownloadFromInstabaseFolder
      //
      btnDownloadFromInstabaseFolder.ChildMode = false;
      btnDownloadFromInstabaseFolder.Image = global::ElumTools.Properties.Resources.LuminaireOpenDownloadedFromInstabaseFolderCommand_Small;
      btnDownloadFromInstabaseFolder.Name = "btnDownloadFromInstabaseFolder";
      btnDownloadFromInstabaseFolder.OptionMode = false;
      btnDownloadFromInstabaseFolder.Size = new System.Drawing.Size( 222, 22 );
      btnDownloadFromInstabaseFolder.Text = "Downloaded from Instabase";
      //
      // ValrefenToolStripMenuItem1
      //
      ValrefenToolStripMenuItem1.ChildMode = false;
      ValrefenToolStripMenuItem1.Name = "ValrefenToolStripMenuItem1";
      ValrefenToolStripMenuItem1.OptionMode = false;
      ValrefenToolStripMenuItem1.Size = new System.Drawing.Size( 222, 22 );
      ValrefenToolStripMenuItem1.Text = "Reset Instabase";
      //
      // LuminaireManagerForm
      //
      AcceptButton = btnOk;
      AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
      AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      BackColor = System.Drawing.SystemColors.Control;
      CancelButton = btnCancel;
      ClientSize = new System.Drawing.Size( 934, 762 );
      Controls.Add( ToolStrip1 );
      Controls.Add( Label4 );
      Controls.Add( Label3 );
      Controls.Add( Label2 );
      Controls.Add( Label1 );
      Controls.Add( ValrefenHelpButton1 );
      Controls.Add( btnOk );
      Controls.Add( btnCancel );
      Controls.Add( grdLuminaires );
      Controls.Add( tabView );
      Controls.Add( PhotometricDataViewer1 );
      Location = new System.Drawing.Point( 0, 0 );
      MinimumSize = new System.Drawing.Size( 800, 660 );
      Name = "LuminaireManagerForm";
      Text = "Luminaire Manager";
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemCheckEdit1 ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )grdLuminaires ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )viewLuminaires ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )btnCopyRenameDelete ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemButtonEdit1 ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemCheckEdit2 ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )btnNoLightSourceHelp ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )btnWrongLightSourceHelp ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )btnInvalidLightSourceHelp ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )btnUnsupportedLightSource ).EndInit();
      ( ( System.ComponentModel.ISupportInitialize )RepositoryItemCheckEdit3 ).EndInit();
      tabView.ResumeLayout( false );
      ToolStrip1.ResumeLayout( false );
      ToolStrip1.PerformLayout();
      ResumeLayout( false );
      PerformLayout();
    }
  }
}
