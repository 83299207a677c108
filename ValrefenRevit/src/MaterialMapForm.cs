/*
 * Drives a grid editor for lighting-related material properties. It shows either the materials of
 * every MaterialMap in MaterialMaps, grouped by whether they are in use, or the entries of one
 * CategoryMaterialMap, grouped by category type. The constructor loads saved settings into the
 * mode and filter controls. UpdateDataSource then binds one of four lazily built row sequences,
 * and UpdateMap switches columns, captions and grouping to match. Cell editors open modal helper
 * dialogs and post their values through PostEditor_EditValueChanged, which, once more than one row
 * is selected, also copies each edit to every row frozen in SelectedObjects. Import and export
 * replace or save maps through a selection dialog, and a hidden key chord reveals a host-document
 * filter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Data.Filtering;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Skins;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.BandedGrid.ViewInfo;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.Drawing;
using Valrefen.Core;
using Valrefen.Graphics;

namespace Valrefen.Revit {
	[System.Runtime.Versioning.SupportedOSPlatform("windows")]
	public partial class MaterialMapForm : ValrefenRevitForm {
		// current inventories
		IEnumerable<MaterialMapInfo> _AggregatedMaterials;
		/// <summary>
		/// Cached subsets used when Show Selected is checked; each stays null until its property
		/// below first reads it.
		/// </summary>
		IEnumerable<MaterialMapInfo> _SelectedMaterials;
		/// <summary>
		/// Category counterpart of the subset above; ImportCategoryMap sets it back to null so it
		/// is rebuilt from the new map.
		/// </summary>
		IEnumerable<MaterialMapInfo> _SelectedCategories;

		// other
		public static HashSet<string> CustomCategoryNames;
		/// <summary>
		/// False while the constructor runs, so the radio-button and Show Selected handlers ignore
		/// the Checked changes made during setup and UpdateDataSource runs only at its explicit
		/// call.
		/// </summary>
		bool Initialized;
		System.Windows.Forms.Timer SummaryUpdateTimer;
		/// <summary>
		/// Set once the Advanced Properties toggle has widened the window; unchecking shrinks the
		/// window back only when this is set, so a form that opens collapsed keeps its size.
		/// </summary>
		bool _chkAdvancedProperties_CheckedChanged_expanded;

		// grid
		CriteriaOperator ProjectMaterialFilterCache;
		/// <summary>
		/// Both caches start null, so the first switch into a mode that was not shown at start-up
		/// shows it unfiltered.
		/// </summary>
		CriteriaOperator CategoryFilterCache;

		// link behavior editor
		bool LockcbxProjectFile;

		// multiple edit
		bool MultipleEdit;

		// export/import
		bool _ExtraneousCommandsVisible;

		#region Constructor

		/// <summary>
		/// Tells the base form which settings class to use; the FormSettings property below casts
		/// the base value to this same type.
		/// </summary>
		protected override Type FormSettingsType {
			get {
				return typeof(MaterialMapFormSettings);
			}
		}

		/// <summary>
		/// Replaced wholesale by ImportCategoryMap; category-mode rows are read from its Map
		/// values.
		/// </summary>
		public CategoryMaterialMap CategoryMap { get; set; }

		string HostDocumentName {
			get {
				return this.HostDocumentMaterialMap.Name;
			}
		}

		/// <summary>
		/// Assumes MaterialMaps has at least one entry and that the first belongs to the host
		/// document; material import and the host-document filter both rely on this.
		/// </summary>
		MaterialMap HostDocumentMaterialMap {
			get {
				return this.MaterialMaps[0];
			}
		}

		public IEnumerable<MaterialMapInfo> AggregatedMaterials {
			get {
				if(this._AggregatedMaterials == null) {
					// Deferred LINQ query that flattens every map's values in list order; it is
					// stored, not materialised, and ImportMaterialMap clears it so the next read
					// builds it again from the current list.
					this._AggregatedMaterials = this.MaterialMaps.SelectMany(x => x.Map.Values);
				}

				return this._AggregatedMaterials;
			}
		}

		public IEnumerable<MaterialMapInfo> SelectedMaterials {
			get {
				if(this._SelectedMaterials == null) {
					// Filters the aggregated query by ResidesOnUserSelectedElement;
					// InitializeOther also reads it to decide whether Show Selected starts
					// checked.
					this._SelectedMaterials = this.AggregatedMaterials.Where(x => x.ResidesOnUserSelectedElement);
				}

				return this._SelectedMaterials;
			}
		}

		public IEnumerable<MaterialMapInfo> SelectedCategories {
			get {
				if(this._SelectedCategories == null) {
					// Same filter for categories, over the Map of whatever CategoryMap is current
					// when this is first read.
					this._SelectedCategories = this.CategoryMap.Map.Values.Where(x => x.ResidesOnUserSelectedElement);
				}

				return this._SelectedCategories;
			}
		}

		protected MaterialMapFormSettings FormSettings {
			get { return (MaterialMapFormSettings)base.FormSettings; }
			set { base.FormSettings = value; }
		}

		/// <summary>
		/// Convenience overload that forwards with English as the interface language.
		/// </summary>
		public MaterialMapForm(List<MaterialMap> materialMaps, CategoryMaterialMap categoryMap, Valrefen.Core.ValrefenSettingsProviderInfo info)
			: this(materialMaps, categoryMap, info, UI.UILanguage.English) { }

		public List<MaterialMap> MaterialMaps { get; set; } = new List<MaterialMap>();
		/// <summary>
		/// Rows a multiple edit is applied to. MultipleEditSelectionChanged refills it from the
		/// grid selection only while MultipleEdit is false, so it can differ from the grid's
		/// current selection.
		/// </summary>
		HashSet<object> SelectedObjects = new HashSet<object>();

		public MaterialMapForm(List<MaterialMap> materialMaps, CategoryMaterialMap categoryMap, Valrefen.Core.ValrefenSettingsProviderInfo info, UI.UILanguage language)
			: base(info, ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Materials_Mapping)) {
			this.SummaryUpdateTimer = new System.Windows.Forms.Timer() { Interval = 1000, Enabled = true };

			// Builds the designer controls; every step below touches them, so this runs first.
			this.InitializeComponent();

			this.MaterialMaps = materialMaps;
			this.CategoryMap = categoryMap;
			// Static set shared by all forms; each new form overwrites it with the material names
			// of the three special category entries.
			CustomCategoryNames = new HashSet<string>(new string[] { categoryMap.InteriorGlass.MaterialName, categoryMap.TransitionGlass.MaterialName, categoryMap.SurfacesWithoutMaterial.MaterialName });

			// Order matters: InitializeOther sets the mode radio buttons and Show Selected from
			// saved settings before UpdateDataSource reads them to pick the row source.
			this.InitializeOther();
			this.UpdateDataSource();
			this.InitializeGrid();
			this.InitializeView();
			this.InitializeControls();

			// From here on, mode and checkbox changes rebind the grid.
			this.Initialized = true;
		}

		void InitializeControls() {
			this.btnExportMap.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
			this.btnImportMap.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show;
			this.ExtraneousCommandsVisible = false; // calls HideExtraneousCommands()
		}

		#endregion

		#region Methods

		/// <summary>
		/// Binds one of four row sources, chosen by mode and Show Selected: aggregated materials,
		/// selected materials, all category entries or selected categories. It then reshapes the
		/// columns, expands groups and clears the selection. Example: By Category with Show
		/// Selected checked binds SelectedCategories.
		/// </summary>
		void UpdateDataSource() {
			if(this.optProjectMaterials.Checked) { // materials
				// Each mode keeps its own filter. Leaving material mode would store the active
				// filter as the category filter, then restore the material filter cached from the
				// last category visit. The swap runs only when the mode changes, as recorded in
				// CategoryOverride.
				if(this.FormSettings.CategoryOverride) {
					this.CategoryFilterCache = View1.ActiveFilterCriteria;
					View1.ActiveFilterCriteria = this.ProjectMaterialFilterCache;
				}
				this.FormSettings.CategoryOverride = false;
				if(this.chkShowSelected.Checked) {
					this.grdMaterialMap.DataSource = this.SelectedMaterials;
				} else {
					this.grdMaterialMap.DataSource = this.AggregatedMaterials;
				}
			} else { // category mode
				if(this.FormSettings.CategoryOverride == false) {
					this.ProjectMaterialFilterCache = View1.ActiveFilterCriteria;
					View1.ActiveFilterCriteria = this.CategoryFilterCache;
				}
				this.FormSettings.CategoryOverride = true;
				if(this.chkShowSelected.Checked) {
					this.grdMaterialMap.DataSource = this.SelectedCategories;
				} else {
					this.grdMaterialMap.DataSource = this.CategoryMap.Map.Values;
				}
			}
			this.UpdateMap();
			this.View1.ExpandAllGroups();
			View1.ClearSelection();
		}

		/// <summary>
		/// Adjusts the columns to the mode recorded in FormSettings.CategoryOverride, so
		/// UpdateDataSource sets that flag before calling it. Material mode groups by InUse
		/// descending, so in-use rows come first, except when Show Selected is checked; category
		/// mode groups by CategoryType.
		/// </summary>
		void UpdateMap() {
			if(this.FormSettings.CategoryOverride == false) {
				this.MaterialNameColumn.Caption = "Material";
				this.RevitPropertiesBand.Caption = "Revit Material Properties";
				this.LinkBand.Caption = "Link";
				this.InUseColumn.Visible = true;
				this.DocumentNameColumn.Visible = true;
				this.GraphicsColorColumn.Visible = true;
				this.GraphicsTransparencyColumn.Visible = true;
				this.LinkColumn.Visible = true;
				this.CategoryTypeColumn.UnGroup();
				this.CategoryOverrideColumn.Visible = false;
				this.CategoryTypeColumn.Visible = false;
				this.LinkSeparatorColumn.Visible = false;
				if(chkShowSelected.Checked == false) {
					this.InUseColumn.Group();
					this.InUseColumn.SortOrder = ColumnSortOrder.Descending;
				}
			} else {
				this.MaterialNameColumn.Caption = "Category";
				this.RevitPropertiesBand.Caption = "Revit Categories";
				this.LinkBand.Caption = "";
				// These columns are ungrouped as well as hidden, so in category mode the rows are
				// grouped only by CategoryType.
				this.InUseColumn.UnGroup();
				this.GraphicsColorColumn.UnGroup();
				this.GraphicsTransparencyColumn.UnGroup();
				this.LinkColumn.UnGroup();
				this.InUseColumn.Visible = false;
				this.GraphicsColorColumn.Visible = false;
				this.GraphicsTransparencyColumn.Visible = false;
				this.LinkColumn.Visible = false;
				this.DocumentNameColumn.Visible = false;
				this.CategoryOverrideColumn.Visible = true;
				this.CategoryTypeColumn.Visible = true;
				this.LinkSeparatorColumn.Visible = true;
				this.CategoryTypeColumn.Group();
				// Sorting by value rather than display text orders the category groups by the
				// underlying CategoryType values.
				this.CategoryTypeColumn.SortMode = DevExpress.XtraGrid.ColumnSortMode.Value;
				this.CategoryTypeColumn.SortOrder = ColumnSortOrder.Ascending;
			}
		}

		#region Initialize Methods

		/// <summary>
		/// Fills the item lists of the three combo editors so cells show descriptions and images
		/// instead of raw enum values.
		/// </summary>
		void InitializeGrid() {
			this.InitializeSurfaceTypeEditor();
			this.InitializeLinkBehaviorEditor(includeBidirectional: false);
			this.InitializeMeshLevelEditor();
		}

		/// <summary>
		/// Loads saved state into the controls. Show Selected is derived from the data, not from
		/// settings: it starts checked whenever at least one material lies on a user-selected
		/// element.
		/// </summary>
		void InitializeOther() {
			this.Icon = System.Drawing.Icon.FromHandle(My.Resources.Images.MaterialMapCommand_Large.GetHicon());
			this.Localize();
			if(this.FormSettings != null) {
				this.chkAdvancedProperties.Checked = this.FormSettings.AdvancedProperties;
				if(this.FormSettings.CategoryOverride == false) {
					this.optProjectMaterials.Checked = true;
				} else {
					this.optCategoryOverride.Checked = true;
				}
				if(this.SelectedMaterials.IsNullOrEmptyValrefen() == false) {
					this.chkShowSelected.Checked = true;
				} else {
					this.chkShowSelected.Checked = false;
				}
			}
			// Called directly because setting Checked raises CheckedChanged only when the value
			// changes; this call also applies column visibility when it did not change.
			this.chkAdvancedProperties_CheckedChanged(null, null);
		}

		void InitializeView() {
			// Turns on auto width after the designer's fixed widths are set, so the columns
			// stretch to fill the grid.
			this.View1.OptionsView.ColumnAutoWidth = true;
			this.MaterialNameColumn.SortOrder = ColumnSortOrder.Ascending;
			this.View1.ExpandAllGroups();
		}

		/// <summary>
		/// Builds the surface-type list from the enum, moves its first value to the end of the
		/// dropdown, and gives every item its localised description and image. Each image is added
		/// just before its item takes index Count - 1, so item and image indexes stay paired.
		/// </summary>
		void InitializeSurfaceTypeEditor() {
			var images = new ImageList();
			this.SurfaceTypeEdit.Items.AddEnum(typeof(SurfaceType));

			// move the first entry to the end of the list
			var firstItem = this.SurfaceTypeEdit.Items[0];
			this.SurfaceTypeEdit.Items.Remove(firstItem);
			this.SurfaceTypeEdit.Items.Add(firstItem);

			foreach(ImageComboBoxItem item in this.SurfaceTypeEdit.Items) {
				var surfaceType = (SurfaceType)item.Value;
				item.Description = EnumerationExtensions.ResourceDescription(surfaceType);
				images.Images.Add(EnumerationExtensions.ResourceImage(surfaceType));
				item.ImageIndex = images.Images.Count - 1;
			}
			this.SurfaceTypeEdit.SmallImages = images;
		}

		/// <summary>
		/// Rebuilds the link-behaviour list from scratch, with a new image list, on each call, and
		/// drops Bidirectional unless includeBidirectional is true. It runs at start-up with false
		/// and again whenever a Link cell opens its editor.
		/// </summary>
		void InitializeLinkBehaviorEditor(bool includeBidirectional) {
			var images = new ImageList();
			this.LinkBehaviorEdit.Items.Clear();
			this.LinkBehaviorEdit.Items.AddEnum(typeof(MaterialLinkBehavior));

			ImageComboBoxItem bidirectionalItem = null;
			foreach(ImageComboBoxItem item in this.LinkBehaviorEdit.Items) {
				var behavior = (MaterialLinkBehavior)item.Value;
				item.Description = EnumerationExtensions.ResourceDescription(behavior);
				images.Images.Add(EnumerationExtensions.ResourceImage(behavior));
				item.ImageIndex = images.Images.Count - 1;
				if(includeBidirectional == false && behavior == MaterialLinkBehavior.Bidirectional) {
					bidirectionalItem = item;
				}
			}
			// The item is removed after the loop because the collection cannot change while it is
			// being enumerated; its image stays in the list, so the other items' image indexes
			// remain valid.
			if(bidirectionalItem != null) {
				this.LinkBehaviorEdit.Items.Remove(bidirectionalItem);
			}
			this.LinkBehaviorEdit.SmallImages = images;
		}

		/// <summary>
		/// Lists mesh level modifiers from highest to lowest underlying value: Sort orders them
		/// ascending and Reverse flips the array. These items carry no images.
		/// </summary>
		void InitializeMeshLevelEditor() {
			Array levels = Enum.GetValues(typeof(Valrefen.Helios.MeshLevelModifier));
			Array.Sort(levels);
			Array.Reverse(levels);
			foreach(Valrefen.Helios.MeshLevelModifier level in levels) {
				var item = new ImageComboBoxItem();
				item.Description = EnumerationExtensions.ResourceDescription(level);
				item.Value = level;
				this.MeshLevelEdit.Items.Add(item);
			}
		}

		#endregion

		public override void Localize() {
			this.LocalizeControls();
			this.LocalizeGrid(this.View1, this.grdMaterialMap);
		}

		#region Event Methods

		#region View1 Grid Methods

		/// <summary>
		/// Blanks the text of the three colour columns for data rows, so those cells show only the
		/// background colour set in View1_RowCellStyle.
		/// </summary>
		void View1_CustomColumnDisplayText(object sender, CustomColumnDisplayTextEventArgs e) {
			if(e.Column.Equals(this.GraphicsColorColumn) ||
				e.Column.Equals(this.ReflectanceColorColumn) || e.Column.Equals(this.LuminanceColorColumn)) {

				if(this.View1.GetRow(e.ListSourceRowIndex) is MaterialMapInfo) {
					e.DisplayText = "";
				}
			}
		}

		/// <summary>
		/// Paints each colour cell with the row's colour and picks a readable text colour from its
		/// HSL brightness. Example: RGB (64, 64, 64) has brightness 0.25, below 0.5, so the text is
		/// white; pure blue (0, 0, 255) gives (255 + 0) / 2 / 255 = 0.5, so the text is black.
		/// </summary>
		void View1_RowCellStyle(object sender, RowCellStyleEventArgs e) {
			if(e.Column.Equals(this.GraphicsColorColumn) ||
				e.Column.Equals(this.ReflectanceColorColumn) || e.Column.Equals(this.LuminanceColorColumn)) {

				if(this.View1.GetRow(e.RowHandle) is MaterialMapInfo info) {
					if(e.Column.Equals(this.GraphicsColorColumn)) {
						e.Appearance.BackColor = info.GraphicsColor.ToColorRgb();
					}
					if(e.Column.Equals(this.ReflectanceColorColumn)) {
						e.Appearance.BackColor = info.ReflectanceColor.ToColorRgb();
					}
					if(e.Column.Equals(this.LuminanceColorColumn)) {
						e.Appearance.BackColor = info.LuminanceColor.ToColorRgb();
					}
					if(e.Appearance.BackColor.GetBrightness() < 0.5d) {
						e.Appearance.ForeColor = System.Drawing.Color.White;
					} else {
						e.Appearance.ForeColor = System.Drawing.Color.Black;
					}
				}
			}
		}

		/// <summary>
		/// Draws the Link and separator cells with the skin's column-header element, so the link
		/// band shows header styling. The bounds change moves the left edge 1 pixel out, the right
		/// edge 2, and the top and bottom 2 each, covering the cell's grid lines.
		/// </summary>
		void View1_CustomDrawCell(object sender, RowCellCustomDrawEventArgs e) {
			if(e.Column.Equals(this.LinkColumn) || e.Column.Equals(this.LinkSeparatorColumn)) {
				var skinPainter = new GridSkinElementsPainter(this.View1);
				var info = new HeaderObjectInfoArgs();
				var bounds = e.Bounds;
				bounds.X -= 1; bounds.Y -= 2; bounds.Width += 3; bounds.Height += 4;
				info.Assign(new ObjectInfoArgs(e.Cache, bounds, DevExpress.Utils.Drawing.ObjectState.Normal));
				info.Graphics = e.Graphics;
				skinPainter.Column.DrawObject(info);
			}
		}

		/// <summary>
		/// In the auto-filter row, the transparency, reflectance and transmittance columns get
		/// their own spin editor, so filter values are entered in the same 0.00 format as the
		/// cells.
		/// </summary>
		void View1_CustomRowCellEdit(object sender, CustomRowCellEditEventArgs e) {
			if(e.RowHandle == GridControl.AutoFilterRowHandle) {
				if(e.Column.Equals(this.GraphicsTransparencyColumn)) {
					e.RepositoryItem = e.Column.ColumnEdit;
				}
				if(e.Column.Equals(this.ReflectanceColumn)) {
					e.RepositoryItem = e.Column.ColumnEdit;
				}
				if(e.Column.Equals(this.TransmittanceColumn)) {
					e.RepositoryItem = e.Column.ColumnEdit;
				}
			}
		}

		/// <summary>
		/// Sets the link options just before a Link cell is edited. The filter row offers every
		/// behaviour; a data row offers Bidirectional only when its material's document is not
		/// linked and SelectedObjects holds at most one row.
		/// </summary>
		void View1_CustomRowCellEditForEditing(object sender, CustomRowCellEditEventArgs e) {
			if(this.optProjectMaterials.Enabled == false) {
				return;
			}
			if(e.Column.Equals(this.LinkColumn)) {
				if(this.View1.IsFilterRow(e.RowHandle)) { // filter panel
					this.InitializeLinkBehaviorEditor(true);
					return;
				}
				// Assumes the edited row is a MaterialMapInfo whose material has a document.
				var doc = (this.View1.GetRow(e.RowHandle) as MaterialMapInfo).Material.Document;
				this.InitializeLinkBehaviorEditor(doc.IsLinked == false && this.SelectedObjects.Count <= 1);
			}
		}

		#endregion

		#region Multiple Edit

		/// <summary>
		/// Sets row-based multi-selection and turns off the focused-row highlight.
		/// </summary>
		void InitializeMultipleEdit() {
			this.View1.OptionsSelection.MultiSelect = true;
			this.View1.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect;
			this.View1.OptionsSelection.EnableAppearanceFocusedRow = false;
		}

		#region Post Editor

		/// <summary>
		/// Shared EditValueChanged handler for the editable repository items. The multiple edit
		/// runs before PostEditor: it reads the editor's new value and writes it into every row in
		/// SelectedObjects. PostEditor then commits the value to the focused row, and
		/// RefreshDataSource repaints the other rows that were changed behind the grid.
		/// </summary>
		void PostEditor_EditValueChanged(object sender, EventArgs e) { // after value has been edited
			#region Multiple Edit

			// edit
			if(this.MultipleEdit) {
				this.ApplyMultipleEdit((BaseEdit)sender, this.View1.FocusedColumn, (MaterialMapInfo)this.View1.GetRow(this.View1.FocusedRowHandle));
			}

			//post
			this.View1.PostEditor();

			if(this.MultipleEdit) {
				this.grdMaterialMap.RefreshDataSource();
			}

			#endregion
		}

		#endregion

		#region Multiple Edit Methods

		/// <summary>
		/// Maps the focused column to the matching property and applies the editor's value to each
		/// row in SelectedObjects. If a conversion or cast throws, the failure is logged with the
		/// column name, value and value type; rows visited before the throw keep the new value.
		/// </summary>
		void ApplyMultipleEdit(BaseEdit editor, GridColumn column, MaterialMapInfo info) {
			try {
				if(column.Equals(this.CategoryOverrideColumn)) {
					this.ApplyMultipleEditValue(X => X.CategoryOverride = Convert.ToBoolean(editor.EditValue));
				}
				if(column.Equals(this.LinkColumn)) {
					this.ApplyMultipleEditValue(X => X.LinkBehavior = (MaterialLinkBehavior)editor.EditValue);
				}
				if(column.Equals(this.SurfaceTypeColumn)) {
					this.ApplyMultipleEditValue(X => X.SurfaceType = (SurfaceType)editor.EditValue);
				}
				if(column.Equals(this.ReflectanceColorColumn)) {
					this.ApplyMultipleEditValue(X => X.ReflectanceColor = (Valrefen.Core.Color4)editor.EditValue);
				}
				if(column.Equals(this.ReflectanceColumn)) {
					// Reflectance and transmittance are stored inside ReflectanceColor. The
					// focused row's colour is updated first, and the new value is then applied to
					// each selected row's own colour.
					info.ReflectanceColor = info.ReflectanceColor.WithReflectance(Convert.ToDouble(editor.EditValue));
					this.ApplyMultipleEditValue(X => X.ReflectanceColor = X.ReflectanceColor.WithReflectance(Convert.ToDouble(editor.EditValue)));
				}
				if(column.Equals(this.TransmittanceColumn)) {
					info.ReflectanceColor = info.ReflectanceColor.WithTransmittance(Convert.ToDouble(editor.EditValue));
					this.ApplyMultipleEditValue(X => X.ReflectanceColor = X.ReflectanceColor.WithTransmittance(Convert.ToDouble(editor.EditValue)));
				}
				if(column.Equals(this.MeshLevelColumn)) {
					this.ApplyMultipleEditValue(X => X.MeshLevel = (Valrefen.Helios.MeshLevelModifier)editor.EditValue);
				}
				if(column.Equals(this.ColorBleedColumn)) {
					this.ApplyMultipleEditValue(X => X.ColorBleed = Convert.ToDouble(editor.EditValue));
				}
				if(column.Equals(this.LuminanceColumn)) {
					this.ApplyMultipleEditValue(X => X.Luminance = Convert.ToDouble(editor.EditValue));
				}
				if(column.Equals(this.LuminanceColorColumn)) {
					this.ApplyMultipleEditValue(X => X.LuminanceColor = (Valrefen.Core.Color4)editor.EditValue);
				}
				if(column.Equals(this.LuminaireLuminousColumn)) {
					this.ApplyMultipleEditValue(X => X.LuminaireLuminous = Convert.ToBoolean(editor.EditValue));
				}
				if(column.Equals(this.SpecularityColumn)) {
					this.ApplyMultipleEditValue(X => X.Specularity = Convert.ToDouble(editor.EditValue));
				}
				if(column.Equals(this.GlossinessColumn)) {
					this.ApplyMultipleEditValue(X => X.Glossiness = Convert.ToDouble(editor.EditValue));
				}
			} catch(Exception ex) {
				ex.Log("Could not apply multiple edit:" + System.Environment.NewLine + column.Name + System.Environment.NewLine + editor.EditValue?.ToString() + System.Environment.NewLine + editor.EditValue?.GetType().ToString());
				return;
			}
		}

		#endregion

		/// <summary>
		/// Runs the setter on each row in SelectedObjects; with an empty set nothing changes.
		/// </summary>
		void ApplyMultipleEditValue(Action<MaterialMapInfo> action) { // for objects other than the one at the focused cell
			foreach(MaterialMapInfo info in this.SelectedObjects) {
				action(info);
			}
		}

		/// <summary>
		/// HighPriority makes these colours win over the even and odd row appearances, marking the
		/// rows a multiple edit will change.
		/// </summary>
		void MultipleEditSelectedRowStyle(RowStyleEventArgs e) {
			if(this.View1.GetRow(e.RowHandle) is MaterialMapInfo info && this.SelectedObjects.Contains(info)) {
				e.HighPriority = true;
				e.Appearance.BackColor = System.Drawing.Color.Black;
				e.Appearance.ForeColor = System.Drawing.Color.White;
			}
		}

		/// <summary>
		/// Refreshes SelectedObjects from the grid selection only while MultipleEdit is false, then
		/// enters multiple edit once more than one row is selected, which freezes the set. Example:
		/// clicking row A gives {A}; Ctrl+clicking B gives {A, B} and sets MultipleEdit; clicking
		/// into row C to edit leaves the set at {A, B}.
		/// </summary>
		void MultipleEditSelectionChanged() {
			if(this.MultipleEdit == false) {
				this.SelectedObjects.Clear();
				foreach(int i in this.View1.GetSelectedRows()) {
					if(this.View1.GetRow(i) is MaterialMapInfo info) {
						this.SelectedObjects.Add(info);
					}
				}
				this.grdMaterialMap.RefreshDataSource();
			}
			if(this.View1.SelectedRowsCount > 1) { this.MultipleEdit = true; }
		}

		/// <summary>
		/// A click on a row indicator leaves multiple edit, so the next selection change captures
		/// the selection again.
		/// </summary>
		void MultipleEditMouseDown(MouseEventArgs e) {
			BandedGridHitInfo hitInfo = this.View1.CalcHitInfo(e.Location);
			if(hitInfo.InRow && hitInfo.HitTest == BandedGridHitTest.RowIndicator) {
				this.MultipleEdit = false;
			}
		}

		void View1_SelectionChanged(object sender, SelectionChangedEventArgs e) {
			this.MultipleEditSelectionChanged();
		}

		#endregion

		void View1_RowStyle(object sender, RowStyleEventArgs e) {
			this.MultipleEditSelectedRowStyle(e);
		}

		void View1_MouseDown(object sender, MouseEventArgs e) {
			this.MultipleEditMouseDown(e);
		}

		#region Editor Methods

		/// <summary>
		/// Shows a colour value as a swatch. It accepts either a Color4 or a System.Drawing.Color,
		/// blanks the text, and for a live editor colours the background, with white or black text
		/// by the same 0.5 brightness rule as the grid cells.
		/// </summary>
		void ColorPopupEdit_CustomDisplayText(object sender, CustomDisplayTextEventArgs e) {
			if(e.Value != null) {
				System.Drawing.Color c;
				if(e.Value.GetType() == typeof(global::Valrefen.Core.Color4)) {
					c = ((global::Valrefen.Core.Color4)e.Value).ToColorRgb();
				} else {
					c = (System.Drawing.Color)e.Value;
				}
				e.DisplayText = "";
				if(sender is PopupContainerEdit dis) {
					dis.BackColor = c;
					if(c.GetBrightness() < 0.5d) {
						dis.ForeColor = System.Drawing.Color.White;
					} else {
						dis.ForeColor = System.Drawing.Color.Black;
					}
				}
			}
		}

		/// <summary>
		/// Opens the colour selector for the focused row: luminous RGB mode in the LuminanceColor
		/// column, otherwise Transmittance for transparent surfaces and Reflectance for the rest.
		/// Assigning EditValue on OK raises EditValueChanged, so the value is posted and copied to
		/// a multiple selection like a typed edit.
		/// </summary>
		void ColorPopupEdit_ButtonClick(object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e) {
			var editor = sender as DevExpress.XtraEditors.PopupContainerEdit;
			var info = this.View1.GetRow(this.View1.FocusedRowHandle) as MaterialMapInfo;
			if(editor != null && info != null) {
				var recentProviderInfo = ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.RecentColors);
				var favoriteProviderInfo = ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.FavoriteColors);
				UI.ColorSelectorMode mode;
				if(this.View1.FocusedColumn.Equals(this.LuminanceColorColumn)) {
					mode = UI.ColorSelectorMode.RGBLuminousm2;
				} else if(info.SurfaceType == SurfaceType.Transparent) {
					mode = UI.ColorSelectorMode.Transmittance;
				} else {
					mode = UI.ColorSelectorMode.Reflectance;
				}
				using(var form = new UI.ColorSelectorForm(mode, (Valrefen.Core.Color4)editor.EditValue, info.MaterialName, recentProviderInfo.SettingsPath, favoriteProviderInfo.SettingsPath, ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.ColorSelectorForm), GetHelpTopicProvider(mode))) {
					if(form.ShowDialog() == DialogResult.OK) {
						editor.EditValue = form.Color;
					}
				}
			}
		}

		/// <summary>
		/// Returns the help topic for each selector mode, or null for any other mode.
		/// </summary>
		UI.ValrefenHelpTopicProvider GetHelpTopicProvider(UI.ColorSelectorMode mode) {
			switch(mode) {
				case Valrefen.UI.ColorSelectorMode.Reflectance:
					return ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Color_Reflectance_or_Transmittance);
				case Valrefen.UI.ColorSelectorMode.Transmittance:
					return ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Transparency);
				case Valrefen.UI.ColorSelectorMode.RGBLuminousm2:
					return ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Luminance_Color);
			}
			return null;
		}

		/// <summary>
		/// Opens the luminance calculator with the current cell value; on OK the result goes back
		/// through EditValue and is posted like a typed edit.
		/// </summary>
		void LuminanceEdit_ButtonClick(object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e) {
			var editor = sender as DevExpress.XtraEditors.PopupContainerEdit;
			if(editor != null) {
				using(var form = new UI.LuminanceCalculatorForm(Convert.ToDouble(editor.EditValue), ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.LuminanceCalculatorForm), ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Luminance_Calibration))) {
					if(form.ShowDialog() == DialogResult.OK) {
						editor.EditValue = form.LuminanceValue;
					}
				}
			}
		}

		/// <summary>
		/// Handles the buttons of the shared 0.00 spin editor. For Reflectance and Transmittance it
		/// edits the focused row's ReflectanceColor directly and refreshes that row, so these
		/// changes bypass EditValueChanged and reach only the focused row. Color bleed and
		/// specularity instead write back through EditValue, which posts normally.
		/// </summary>
		void DecimalFractionEdit_ButtonClick(object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e) {
			var info = this.View1.GetRow(this.View1.FocusedRowHandle) as MaterialMapInfo;
			if(info != null) {
				var recentProviderInfo = ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.RecentColors);
				var favoriteProviderInfo = ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.FavoriteColors);
				UI.ColorSelectorMode mode;

				// mode
				if(info.SurfaceType == SurfaceType.Transparent) {
					mode = UI.ColorSelectorMode.Transmittance;
				} else {
					mode = UI.ColorSelectorMode.Reflectance;
				}

				// color selector
				if(this.View1.FocusedColumn.Equals(this.ReflectanceColumn)) {
					using(var form = new UI.ColorSelectorForm(mode, info.ReflectanceColor, info.MaterialName, recentProviderInfo.SettingsPath, favoriteProviderInfo.SettingsPath, ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.ColorSelectorForm), this.GetHelpTopicProvider(mode))) {
						if(form.ShowDialog() == DialogResult.OK) {
							info.ReflectanceColor = form.Color;
							// For a transparent surface, the Reflectance value is taken from the
							// colour's transmittance.
							if(info.SurfaceType == SurfaceType.Transparent) {
								info.Reflectance = info.ReflectanceColor.Transmittance;
							} else {
								info.Reflectance = info.ReflectanceColor.Reflectance;
							}
						}
					}
					// Runs even when the dialog is cancelled; the row is then redrawn unchanged.
					this.View1.RefreshRow(this.View1.FocusedRowHandle);
				}
				if(this.View1.FocusedColumn.Equals(this.TransmittanceColumn)) {
					using(var form = new UI.ColorSelectorForm(mode, info.ReflectanceColor, info.MaterialName, recentProviderInfo.SettingsPath, favoriteProviderInfo.SettingsPath, ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.ColorSelectorForm), this.GetHelpTopicProvider(mode))) {
						if(form.ShowDialog() == DialogResult.OK) {
							info.ReflectanceColor = form.Color;
							if(info.SurfaceType == SurfaceType.Transparent) {
								info.Transmittance = info.ReflectanceColor.Emittance;
							} else {
								info.Transmittance = info.ReflectanceColor.Transmittance;
							}
						}
					}
					this.View1.RefreshRow(this.View1.FocusedRowHandle);
				}
			}

			// other forms
			if(this.View1.FocusedColumn.Equals(this.ColorBleedColumn)) {
				var editor = sender as DevExpress.XtraEditors.SpinEdit;
				if(editor != null) {
					using(var form = new UI.ColorBleedForm(Convert.ToDouble(editor.EditValue), ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.ColorBleedForm), ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Color_Bleed))) {
						if(form.ShowDialog() == DialogResult.OK) {
							editor.EditValue = form.ColorBleed;
						}
					}
				}
			}
			if(this.View1.FocusedColumn.Equals(this.SpecularityColumn)) {
				var editor = sender as DevExpress.XtraEditors.SpinEdit;
				if(editor != null) {
					using(var form = new UI.SpecularityForm(Convert.ToDouble(editor.EditValue), ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.SpecularityForm), ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Specularity))) {
						if(form.ShowDialog() == DialogResult.OK) {
							editor.EditValue = form.Parameter;
						}
					}
				}
			}
		}

		/// <summary>
		/// Selecting all text on click lets a typed value replace the old one.
		/// </summary>
		void DecimalFractionEdit_MouseUp(object sender, MouseEventArgs e) {
			((BaseEdit)sender).SelectAll();
		}

		#endregion

		/// <summary>
		/// Enter moves to the same column in the next row and Shift+Enter to the previous row;
		/// marking the key handled stops the view's EnterMoveNextColumn option from moving to the
		/// next column instead.
		/// </summary>
		private void grdMaterialMap_ProcessGridKey(object sender, KeyEventArgs e) {
			if(e.KeyCode == Keys.Enter) {
				if(e.Modifiers == Keys.Shift) {
					this.View1.FocusedRowHandle--;
				} else {
					this.View1.FocusedRowHandle++;
				}
				e.Handled = true;
			}
		}

		/// <summary>
		/// Shows or hides the seven advanced columns, stores the choice in settings, and resizes
		/// the window around its centre. Expanding moves Left by 100 and widens by 200 pixels, both
		/// scaled by DpiFactor: at 1.5 the window moves 150 left and grows 300, adding 150 on each
		/// side.
		/// </summary>
		void chkAdvancedProperties_CheckedChanged(object sender, EventArgs e) {
			this.MeshLevelColumn.Visible = this.chkAdvancedProperties.Checked;
			this.ColorBleedColumn.Visible = this.chkAdvancedProperties.Checked;
			this.LuminanceColumn.Visible = this.chkAdvancedProperties.Checked;
			this.LuminanceColorColumn.Visible = this.chkAdvancedProperties.Checked;
			this.LuminaireLuminousColumn.Visible = this.chkAdvancedProperties.Checked;
			this.SpecularityColumn.Visible = this.chkAdvancedProperties.Checked;
			this.GlossinessColumn.Visible = this.chkAdvancedProperties.Checked;

			this.FormSettings.AdvancedProperties = this.chkAdvancedProperties.Checked;

			if(this.chkAdvancedProperties.Checked) {
				this.chkAdvancedProperties.Image = My.Resources.Images.DoubleArrowLeft;
				this.Left -= (int)Math.Round(100f * this.DpiFactor);
				this.Width += (int)Math.Round(200f * this.DpiFactor);
				this._chkAdvancedProperties_CheckedChanged_expanded = true;
			} else {
				this.chkAdvancedProperties.Image = My.Resources.Images.DoubleArrowRight;
				if(this._chkAdvancedProperties_CheckedChanged_expanded) {
					this.Left += (int)Math.Round(100f * this.DpiFactor);
					this.Width -= (int)Math.Round(200f * this.DpiFactor);
				}
			}
		}

		/// <summary>
		/// Only this radio button is wired; because the two buttons exclude each other, switching
		/// either way changes its Checked value and lands here.
		/// </summary>
		private void optProjectMaterials_CheckedChanged(object sender, EventArgs e) {
			if(this.Initialized) {
				this.UpdateDataSource();
			}
		}

		/// <summary>
		/// Show Selected and the host-document filter are kept exclusive; unchecking the other box
		/// runs its own handler, which clears the host filter.
		/// </summary>
		private void chkShowSelected_CheckedChanged(object sender, EventArgs e) {
			if(this.Initialized) {
				if(this.chkShowHostDocMaterials.Checked && this.chkShowSelected.Checked) {
					this.chkShowHostDocMaterials.Checked = false;
				}

				this.UpdateDataSource();
			}
		}

		private void SummaryUpdateTimer_Tick(object sender, EventArgs e) {
			if(this.CategoryMap != null) {
				var count = this.CategoryMap.Map.Values.Where(x => x.CategoryOverride == true).Count();
				string text = this.optCategoryOverride.Text;

				this.optCategoryOverride.Text = text;
			}
		}

		/// <summary>
		/// Clearing Show Selected here raises its handler, which rebinds the grid before the host
		/// filter is applied.
		/// </summary>
		private void chkShowHostDocMaterials_CheckedChanged(object sender, EventArgs e) {
			if(this.chkShowSelected.Checked && chkShowHostDocMaterials.Checked) {
				this.chkShowSelected.Checked = false;
			}

			if(this.chkShowHostDocMaterials.Checked) {
				this.ApplyHostDocumentFilter();
			} else {
				this.RemoveHostDocumentFilter();
			}
		}

		/// <summary>
		/// Replaces the whole active filter, including any auto-filter row values, with
		/// DocumentName equal to the host document's name.
		/// </summary>
		void ApplyHostDocumentFilter() {
			var filter = new BinaryOperator("DocumentName", this.HostDocumentName);
			View1.ActiveFilterCriteria = null;
			View1.ActiveFilterCriteria = DevExpress.Data.Filtering.CriteriaOperator.Or(filter);
		}

		/// <summary>
		/// Clears every filter, not only the host one, and restores the sort by name; BeginSort and
		/// EndSort batch the change so the view sorts once.
		/// </summary>
		void RemoveHostDocumentFilter() {
			View1.ActiveFilterCriteria = null;
			View1.BeginSort();
			try {
				View1.ClearSorting();
				this.MaterialNameColumn.SortOrder = ColumnSortOrder.Ascending;
			} catch(Exception) {

			} finally {
				View1.EndSort();
			}
		}

		/// <summary>
		/// After the selection dialog returns OK, each material map, and then the category map, is
		/// saved if its Export flag is set.
		/// </summary>
		void btnExportMap_Click(object sender, EventArgs e) {
			using(var form = new MaterialMapSelectionForm(this.MaterialMaps, new CategoryMaterialMap[] { this.CategoryMap }, MaterialMapSelectionForm.FormMode.Export)) {
				if(form.ShowDialog() == DialogResult.OK) {
					foreach(var map in this.MaterialMaps) {
						if(map.Export) {
							this.ExportMap(map);
						}
					}
					if(this.CategoryMap.Export) {
						this.ExportMap(this.CategoryMap);
					}
				}
			}
		}

		void ExportMap(MaterialMap map) {
			MaterialMap.SaveFile(map);
		}

		void ExportMap(CategoryMaterialMap catMap) {
			CategoryMaterialMap.SaveFile(catMap);
		}

		/// <summary>
		/// A flagged category map takes precedence. Otherwise only the first flagged material map
		/// is loaded, with index counting the maps before it. Example: with Import set on entries 1
		/// and 2, index stops at 1, entry 1 is loaded and the method returns.
		/// </summary>
		void btnImportMap_Click(object sender, EventArgs e) {
			using(var form = new MaterialMapSelectionForm(this.MaterialMaps, new CategoryMaterialMap[] { this.CategoryMap }, MaterialMapSelectionForm.FormMode.Import)) {
				if(form.ShowDialog() == DialogResult.OK) {
					int index = 0;
					if(this.CategoryMap.Import) {
						this.ImportCategoryMap(this.CategoryMap);
					} else {
						foreach(var map in this.MaterialMaps) {
							if(map.Import) {
								this.ImportMaterialMap(this.MaterialMaps.Where(m => m.Import == true).First(), index);
								return;
							}
							index++;
						}
					}
				}
			}
		}

		/// <summary>
		/// Loads a file for the map at the given index against the host document; a null result
		/// leaves everything unchanged. Otherwise the list entry is replaced and the aggregated
		/// cache dropped, so the rebound rows come from the new map.
		/// </summary>
		void ImportMaterialMap(MaterialMap mapToEdit, int mapToEditIndex) {
			var mapToEditName = mapToEdit.Name;
			var map = MaterialMap.LoadFile(this.HostDocumentMaterialMap.Document, this.MaterialMaps[mapToEditIndex]);
			if(map == null){
				return;
			}
			this.MaterialMaps[mapToEditIndex] = map;

			this._AggregatedMaterials = null;
			this.UpdateDataSource();
		}

		/// <summary>
		/// The current map is passed to LoadFile. CategoryMap and its selected-row cache change
		/// only on a non-null result, but the grid is rebound either way.
		/// </summary>
		void ImportCategoryMap(CategoryMaterialMap preserveMap) {
			var categoryMaterialMap = CategoryMaterialMap.LoadFile(preserveMap);

			if(categoryMaterialMap != null) {
				this.CategoryMap = categoryMaterialMap;
				this._SelectedCategories = null;
			}
			this.UpdateDataSource();
		}

		#endregion

		#endregion

		#region Import Export

		/// <summary>
		/// Setting this property also shows or hides the host-document checkbox, so assign the
		/// property rather than the field.
		/// </summary>
		bool ExtraneousCommandsVisible {
			get {
				return this._ExtraneousCommandsVisible;
			}
			set {
				this._ExtraneousCommandsVisible = value;
				if(this._ExtraneousCommandsVisible) {
					this.ShowExtraneousCommands();
				} else {
					this.HideExtraneousCommands();
				}
			}
		}

		void ShowExtraneousCommands() {
			this.chkShowHostDocMaterials.Visible = true;
		}

		void HideExtraneousCommands() {
			this.chkShowHostDocMaterials.Visible = false;
		}

		/// <summary>
		/// Lets ProcessKey see keys before the dialog's own handling. A handled key returns true
		/// and is consumed; otherwise normal handling, such as Enter and Escape for the accept and
		/// cancel buttons, continues.
		/// </summary>
		protected override bool ProcessDialogKey(Keys keyData) {
			var e = new KeyEventArgs(keyData);

			// call methods
			this.ProcessKey(e);

			if(e.Handled) {
				return true;
			}

			// continue default operation if event was not handled
			return base.ProcessDialogKey(keyData);
		}

		/// <summary>
		/// The chord toggles ExtraneousCommandsVisible, which shows or hides the host-document
		/// checkbox.
		/// </summary>
		void ProcessKey(KeyEventArgs e) {
			// Ctrl + Shift + Alt + B
			if(e.Modifiers == (Keys.Control | Keys.Shift | Keys.Alt) && e.KeyCode == Keys.B) {
				this.ExtraneousCommandsVisible = !this.ExtraneousCommandsVisible;
				e.Handled = true;
			}
		}

		#endregion
	}
}
