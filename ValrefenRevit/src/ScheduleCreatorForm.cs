/*
 * Lets the user pick the calculation modes, metrics, descriptive fields, statistics and room or
 * space parameters of a lighting results schedule, then creates that schedule in the Revit
 * document and makes it the active view. Initialize fills five checked lists with enum resource
 * strings, InitializeChkBoxes ticks them from a default definition by index, and the Get methods
 * turn ticked strings back into flags by comparing against the same strings. ScheduleDefinition
 * joins the five getters, and both the suggested name and Create use it. The static
 * LocalizeResources flag is shared state that the lists and the getters must agree on.
 */
using Autodesk.Revit.DB.Electrical;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using CalcPoints = Valrefen.Core.CalcPoints;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Valrefen.UI;

namespace Valrefen.Revit;

[global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated]
public class ScheduleCreatorForm : ValrefenForm
{
	/// <summary>
	/// Designer container; Dispose releases it only when disposing and it is not null.
	/// </summary>
	private IContainer components;
	internal ValrefenHelpButton ValrefenHelpButton1;
	internal System.Windows.Forms.Button btnClose;
	internal System.Windows.Forms.Button btnCreate;
	/// <summary>
	/// Each list gets its items from Initialize in a fixed order, and InitializeChkBoxes addresses
	/// them by that index. Reordering the Add calls therefore requires changing the indices there
	/// too.
	/// </summary>
	internal System.Windows.Forms.CheckedListBox chkList_CalculationModes;
	internal System.Windows.Forms.CheckedListBox chkList_Metrics;
	internal System.Windows.Forms.CheckedListBox chkList_DescriptionFields;
	internal System.Windows.Forms.Label Label1;
	internal System.Windows.Forms.Label Label2;
	internal System.Windows.Forms.Label Label3;
	internal System.Windows.Forms.CheckedListBox chkList_Statistics;
	internal System.Windows.Forms.Label Label4;
	internal System.Windows.Forms.TextBox ScheduleNameTxtBox;
	internal System.Windows.Forms.Label Label5;
	internal System.Windows.Forms.Button ResetNameBtn;
	internal System.Windows.Forms.CheckedListBox chkListRoomSpace;
	internal System.Windows.Forms.Label Label6;

	/// <summary>
	/// Each read builds a new definition from the current tick state, so it follows the latest
	/// clicks. It carries no name until btnCreate_Click adds one with WithName. Arguments evaluate
	/// left to right, so the modes and metrics getters have set LocalizeResources back to true
	/// before the statistics, descriptive and room/space getters compare against localized text.
	/// </summary>
	public LightingResultsScheduleDefinition ScheduleDefinition => new LightingResultsScheduleDefinition(GetCalculationModes(), GetMetrics(), GetStatisticTypes(), GetDescriptiveFields(), GetRoomSpaceParameters());

	/// <summary>
	/// Doc and UIDoc are set once in the constructor. Doc is the document the schedule is built in,
	/// and UIDoc is used to switch the active view to it.
	/// </summary>
	private Document Doc { get; set; }

	/// <summary>
	/// Starts true, so ticking modes or metrics rewrites the name box. A key press in the box sets
	/// it false, and ResetNameBtn sets it true again.
	/// </summary>
	private bool AutoScheduleNameMode { get; set; } = true;

	private UIDocument UIDoc { get; set; }

	/// <summary>
	/// The order of the body matters. InitializeComponent must create the lists before Initialize
	/// adds items, and the items must exist before InitializeChkBoxes sets them by index. The name
	/// is generated last so it reflects the default ticks.
	/// </summary>
	public ScheduleCreatorForm(UIDocument uIDoc, ValrefenSettingsProviderInfo info, LightingResultsScheduleDefinition defaultDefinition)
		: base(info, ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Scheduling_Calculation_Results))
	{
		InitializeComponent();
		Initialize();
		Doc = uIDoc.Document;
		UIDoc = uIDoc;
		InitializeChkBoxes(defaultDefinition);
		ScheduleNameTxtBox.Text = LightingResultsScheduleDefinition.CreateScheduleName(ScheduleDefinition);
	}

	private void Initialize()
	{
		// Modes and metrics are listed with LocalizeResources off, so their text does not depend
		// on the UI language. The modes and metrics getters turn localization off again so their
		// comparison strings are built the same way as these items.
		EnumResourceConverterModule.LocalizeResources = false;
		chkList_CalculationModes.Items.Add(EnumResourceConverterModule.ToResourceString(CalculationMode.Default));
		chkList_CalculationModes.Items.Add(EnumResourceConverterModule.ToResourceString(CalculationMode.Emergency));
		chkList_CalculationModes.Items.Add(EnumResourceConverterModule.ToResourceString(CalculationMode.Daylighting));
		chkList_CalculationModes.Items.Add(EnumResourceConverterModule.ToResourceString(CalculationMode.Horticulture));
		chkList_Metrics.Items.Add(EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.Illuminance));
		chkList_Metrics.Items.Add(EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.LuminanceDiffuse));
		chkList_Metrics.Items.Add(EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.VerticalIlluminance));
		chkList_Metrics.Items.Add(EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.DaylightFactor));
		EnumResourceConverterModule.LocalizeResources = true;
		// From here on, items are added with localization on. That is the state the statistics,
		// descriptive and room/space getters compare against.
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.CalculationPointsName));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Calculated));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Updated));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.CalculationModes));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Metrics));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.DaylightingCondition));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.DaylightingSite));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.PointsCount));
		chkList_DescriptionFields.Items.Add(EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Enabled));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.RoomName));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.RoomNumber));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceActualLightingLoad));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceActualLightingLoadPerArea));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceName));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceNumber));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceSpecifiedLighingLoad));
		chkListRoomSpace.Items.Add(EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceSpecifiedLighitngLoadPerArea));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.AverageToMinimumRatio));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.MaximumToMinimumRatio));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.MaximumToAverageRatio));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.MinimumToMaximumRatio));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.Maximum));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.Minimum));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.Average));
		chkList_Statistics.Items.Add(EnumResourceConverterModule.ToResourceString(StatisticType.MinimumToAverageRatio));
	}

	/// <summary>
	/// Starts from None, so an empty selection returns None. Each ticked text is compared in turn
	/// with each mode's unlocalized resource string. The first match passes the running result and
	/// that mode to SetEnumFlag, and what it returns is kept. Ticking Emergency and Daylighting,
	/// for example, makes two such calls, one per mode. Text matching no branch is ignored.
	/// </summary>
	public CalculationMode GetCalculationModes()
	{
		CalculationMode result = CalculationMode.None;
		EnumResourceConverterModule.LocalizeResources = false;
		foreach (object item in chkList_CalculationModes.CheckedItems)
		{
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalculationMode.Default))
			{
				result = result.SetEnumFlag(CalculationMode.Default);
			}
			else if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalculationMode.Emergency))
			{
				result = result.SetEnumFlag(CalculationMode.Emergency);
			}
			else if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalculationMode.Daylighting))
			{
				result = result.SetEnumFlag(CalculationMode.Daylighting);
			}
			else if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalculationMode.Horticulture))
			{
				result = result.SetEnumFlag(CalculationMode.Horticulture);
			}
		}
		EnumResourceConverterModule.LocalizeResources = true;
		return result;
	}

	/// <summary>
	/// Matches like GetCalculationModes, but each hit ends with continue instead of an else-if
	/// chain, and SetEnumFlag is given bIsOn: true. The result starts at the enum's zero value,
	/// which is returned when nothing is ticked. DaylightFactor is tested before
	/// VerticalIlluminance, unlike the list order. Since each text matches one metric, this only
	/// matters if two metrics share a resource string.
	/// </summary>
	public CalcPoints.Metric GetMetrics()
	{
		CalcPoints.Metric result = default;
		EnumResourceConverterModule.LocalizeResources = false;
		foreach (object item in chkList_Metrics.CheckedItems)
		{
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.Illuminance))
			{
				result = result.SetEnumFlag(CalcPoints.Metric.Illuminance, bIsOn: true);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.LuminanceDiffuse))
			{
				result = result.SetEnumFlag(CalcPoints.Metric.LuminanceDiffuse, bIsOn: true);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.DaylightFactor))
			{
				result = result.SetEnumFlag(CalcPoints.Metric.DaylightFactor, bIsOn: true);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(CalcPoints.Metric.VerticalIlluminance))
			{
				result = result.SetEnumFlag(CalcPoints.Metric.VerticalIlluminance, bIsOn: true);
				continue;
			}
		}
		// Restores the shared setting for later callers and for the getters that compare
		// against localized strings.
		EnumResourceConverterModule.LocalizeResources = true;
		return result;
	}

	/// <summary>
	/// Unlike the modes and metrics getters, this leaves LocalizeResources alone and compares
	/// against whatever the flag currently yields. Matches therefore hold only while the flag is
	/// true, as it was when Initialize added these items. With nothing ticked, the enum's zero
	/// value is returned.
	/// </summary>
	public StatisticType GetStatisticTypes()
	{
		StatisticType result = default;
		foreach (object item in chkList_Statistics.CheckedItems)
		{
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.AverageToMinimumRatio))
			{
				result = result.SetEnumFlag(StatisticType.AverageToMinimumRatio);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.MaximumToMinimumRatio))
			{
				result = result.SetEnumFlag(StatisticType.MaximumToMinimumRatio);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.MaximumToAverageRatio))
			{
				result = result.SetEnumFlag(StatisticType.MaximumToAverageRatio);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.MinimumToMaximumRatio))
			{
				result = result.SetEnumFlag(StatisticType.MinimumToMaximumRatio);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.Maximum))
			{
				result = result.SetEnumFlag(StatisticType.Maximum);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.Minimum))
			{
				result = result.SetEnumFlag(StatisticType.Minimum);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.Average))
			{
				result = result.SetEnumFlag(StatisticType.Average);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(StatisticType.MinimumToAverageRatio))
			{
				result = result.SetEnumFlag(StatisticType.MinimumToAverageRatio);
				continue;
			}
		}
		return result;
	}

	/// <summary>
	/// Same matching over the nine descriptive fields, starting from None. Like GetStatisticTypes,
	/// it relies on localization being on.
	/// </summary>
	public ScheduleDescriptiveFields GetDescriptiveFields()
	{
		ScheduleDescriptiveFields result = ScheduleDescriptiveFields.None;
		foreach (object item in chkList_DescriptionFields.CheckedItems)
		{
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.CalculationPointsName))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.CalculationPointsName);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Calculated))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.Calculated);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Updated))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.Updated);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.CalculationModes))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.CalculationModes);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Metrics))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.Metrics);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.DaylightingCondition))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.DaylightingCondition);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.DaylightingSite))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.DaylightingSite);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.PointsCount))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.PointsCount);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(ScheduleDescriptiveFields.Enabled))
			{
				result = result.SetEnumFlag(ScheduleDescriptiveFields.Enabled);
				continue;
			}
		}
		return result;
	}

	/// <summary>
	/// Same matching over the room and space items, starting from None. InitializeChkBoxes does not
	/// touch this list, so its ticks come only from the user.
	/// </summary>
	public RoomSpaceParameters GetRoomSpaceParameters()
	{
		RoomSpaceParameters result = RoomSpaceParameters.None;
		foreach (object item in chkListRoomSpace.CheckedItems)
		{
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.RoomName))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.RoomName);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.RoomNumber))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.RoomNumber);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceActualLightingLoad))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.SpaceActualLightingLoad);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceActualLightingLoadPerArea))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.SpaceActualLightingLoadPerArea);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceName))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.SpaceName);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceNumber))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.SpaceNumber);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceSpecifiedLighingLoad))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.SpaceSpecifiedLighingLoad);
				continue;
			}
			if (item.ToString() == EnumResourceConverterModule.ToResourceString(RoomSpaceParameters.SpaceSpecifiedLighitngLoadPerArea))
			{
				result = result.SetEnumFlag(RoomSpaceParameters.SpaceSpecifiedLighitngLoadPerArea);
				continue;
			}
		}
		return result;
	}

	/// <summary>
	/// Indices refer to the order in which Initialize added the items. For example, index 2 of the
	/// metrics list is VerticalIlluminance because it was the third metric added. SetItemChecked
	/// throws if an index is not below the item count.
	/// </summary>
	public void InitializeChkBoxes(LightingResultsScheduleDefinition definition)
	{
		// Every item here is set explicitly to true or false, so calling this again replaces any
		// ticks the user made. Setting ticks from code raises no MouseUp, so the constructor
		// refreshes the name box itself afterwards.
		chkList_CalculationModes.SetItemChecked(0, definition.CalculationModes.HasFlag(CalculationMode.Default));
		chkList_CalculationModes.SetItemChecked(1, definition.CalculationModes.HasFlag(CalculationMode.Emergency));
		chkList_CalculationModes.SetItemChecked(2, definition.CalculationModes.HasFlag(CalculationMode.Daylighting));
		chkList_CalculationModes.SetItemChecked(3, definition.CalculationModes.HasFlag(CalculationMode.Horticulture));
		chkList_Metrics.SetItemChecked(0, definition.Metrics.HasFlag(CalcPoints.Metric.Illuminance));
		chkList_Metrics.SetItemChecked(1, definition.Metrics.HasFlag(CalcPoints.Metric.LuminanceDiffuse));
		chkList_Metrics.SetItemChecked(2, definition.Metrics.HasFlag(CalcPoints.Metric.VerticalIlluminance));
		chkList_Metrics.SetItemChecked(3, definition.Metrics.HasFlag(CalcPoints.Metric.DaylightFactor));
		// Indices 0 to 7 are set. The ninth item, Enabled, keeps the state it already has.
		chkList_DescriptionFields.SetItemChecked(0, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.CalculationPointsName));
		chkList_DescriptionFields.SetItemChecked(1, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.Calculated));
		chkList_DescriptionFields.SetItemChecked(2, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.Updated));
		chkList_DescriptionFields.SetItemChecked(3, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.CalculationModes));
		chkList_DescriptionFields.SetItemChecked(4, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.Metrics));
		chkList_DescriptionFields.SetItemChecked(5, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.DaylightingCondition));
		chkList_DescriptionFields.SetItemChecked(6, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.DaylightingSite));
		chkList_DescriptionFields.SetItemChecked(7, definition.DescriptiveFields.HasFlag(ScheduleDescriptiveFields.PointsCount));
		chkList_Statistics.SetItemChecked(0, definition.StatisticTypes.HasFlag(StatisticType.AverageToMinimumRatio));
		chkList_Statistics.SetItemChecked(1, definition.StatisticTypes.HasFlag(StatisticType.MaximumToMinimumRatio));
		chkList_Statistics.SetItemChecked(2, definition.StatisticTypes.HasFlag(StatisticType.MaximumToAverageRatio));
		chkList_Statistics.SetItemChecked(3, definition.StatisticTypes.HasFlag(StatisticType.MinimumToMaximumRatio));
		chkList_Statistics.SetItemChecked(4, definition.StatisticTypes.HasFlag(StatisticType.Maximum));
		chkList_Statistics.SetItemChecked(5, definition.StatisticTypes.HasFlag(StatisticType.Minimum));
		chkList_Statistics.SetItemChecked(6, definition.StatisticTypes.HasFlag(StatisticType.Average));
		chkList_Statistics.SetItemChecked(7, definition.StatisticTypes.HasFlag(StatisticType.MinimumToAverageRatio));
	}

	/// <summary>
	/// The name comes from the text box as it stands, whether generated or typed, and WithName
	/// attaches it to a fresh definition from the current ticks. The ScheduleCreator built from Doc
	/// and that definition exposes the schedule through Schedule, which becomes the active view.
	/// Because btnCreate's DialogResult is OK, a modal dialog closes after this click.
	/// </summary>
	private void btnCreate_Click(object sender, EventArgs e)
	{
		LightingResultsScheduleDefinition lightingResultsScheduleDefinition = ScheduleDefinition.WithName(ScheduleNameTxtBox.Text);
		ScheduleCreator scheduleCreator = new(Doc, lightingResultsScheduleDefinition);
		UIDoc.ActiveView = scheduleCreator.Schedule;
	}

	/// <summary>
	/// Wired to MouseUp rather than ItemCheck. ItemCheck is raised before the check state changes,
	/// so CheckedItems read there would still show the old selection; by MouseUp, the CheckOnClick
	/// toggle has already been applied. A typed name is left alone because the rebuild happens only
	/// in automatic mode.
	/// </summary>
	private void chkList_Metrics_ItemCheck(object sender, MouseEventArgs e)
	{
		if (AutoScheduleNameMode)
		{
			ScheduleNameTxtBox.Text = LightingResultsScheduleDefinition.CreateScheduleName(ScheduleDefinition);
		}
	}

	/// <summary>
	/// Same as the metrics handler, for the modes list. Reading ScheduleDefinition rebuilds all
	/// five selections before the name is generated.
	/// </summary>
	private void chkList_CalculationModes_ItemCheck(object sender, MouseEventArgs e)
	{
		if (AutoScheduleNameMode)
		{
			LightingResultsScheduleDefinition lightingResultsScheduleDefinition = ScheduleDefinition;
			ScheduleNameTxtBox.Text = LightingResultsScheduleDefinition.CreateScheduleName(ScheduleDefinition);
		}
	}

	/// <summary>
	/// Any key pressed in the box switches off automatic naming, including keys that leave the text
	/// unchanged, such as arrow keys. Later ticks then no longer overwrite the name.
	/// </summary>
	private void ScheduleNameTxtBox_KeyDown(object sender, KeyEventArgs e)
	{
		AutoScheduleNameMode = false;
	}

	/// <summary>
	/// Turns automatic naming back on and replaces the box's text right away with the name
	/// generated from the current ticks, discarding any typed name.
	/// </summary>
	private void ResetNameBtn_Click(object sender, EventArgs e)
	{
		AutoScheduleNameMode = true;
		ScheduleNameTxtBox.Text = LightingResultsScheduleDefinition.CreateScheduleName(ScheduleDefinition);
	}

	/// <summary>
	/// base.Dispose runs in finally, so the form is disposed even if releasing components throws.
	/// </summary>
	[DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		try
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
		}
		finally
		{
			base.Dispose(disposing);
		}
	}

	/// <summary>
	/// Creates the controls and wires the Create and Reset clicks, MouseUp on the modes and metrics
	/// lists, and KeyDown on the name box. AcceptButton makes Enter trigger Create, and
	/// CancelButton makes Escape trigger Close, whose DialogResult is Cancel. The lists are created
	/// empty; their items come from Initialize, which the constructor runs next.
	/// </summary>
	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		btnClose = new System.Windows.Forms.Button();
		btnCreate = new System.Windows.Forms.Button();
		btnCreate.Click += btnCreate_Click;
		chkList_CalculationModes = new System.Windows.Forms.CheckedListBox();
		chkList_CalculationModes.MouseUp += chkList_CalculationModes_ItemCheck;
		chkList_Metrics = new System.Windows.Forms.CheckedListBox();
		chkList_Metrics.MouseUp += chkList_Metrics_ItemCheck;
		chkList_DescriptionFields = new System.Windows.Forms.CheckedListBox();
		Label1 = new System.Windows.Forms.Label();
		Label2 = new System.Windows.Forms.Label();
		Label3 = new System.Windows.Forms.Label();
		chkList_Statistics = new System.Windows.Forms.CheckedListBox();
		Label4 = new System.Windows.Forms.Label();
		ScheduleNameTxtBox = new System.Windows.Forms.TextBox();
		ScheduleNameTxtBox.KeyDown += ScheduleNameTxtBox_KeyDown;
		Label5 = new System.Windows.Forms.Label();
		ResetNameBtn = new System.Windows.Forms.Button();
		ResetNameBtn.Click += ResetNameBtn_Click;
		chkListRoomSpace = new System.Windows.Forms.CheckedListBox();
		Label6 = new System.Windows.Forms.Label();
		ValrefenHelpButton1 = new ValrefenHelpButton();
		SuspendLayout();
		// 
		// btnClose
		// 
		btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
		btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		btnClose.Location = new System.Drawing.Point(568, 345);
		btnClose.Name = "btnClose";
		btnClose.Size = new System.Drawing.Size(75, 23);
		btnClose.TabIndex = 6;
		btnClose.Text = "Close";
		btnClose.UseVisualStyleBackColor = true;
		// 
		// btnCreate
		// 
		btnCreate.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
		btnCreate.DialogResult = System.Windows.Forms.DialogResult.OK;
		btnCreate.Location = new System.Drawing.Point(487, 345);
		btnCreate.Name = "btnCreate";
		btnCreate.RightToLeft = RightToLeft.Yes;
		btnCreate.Size = new System.Drawing.Size(75, 23);
		btnCreate.TabIndex = 5;
		btnCreate.Text = "Create";
		btnCreate.UseVisualStyleBackColor = true;
		// 
		// chkList_CalculationModes
		// 
		chkList_CalculationModes.CheckOnClick = true;
		chkList_CalculationModes.FormattingEnabled = true;
		chkList_CalculationModes.Location = new System.Drawing.Point(21, 65);
		chkList_CalculationModes.Margin = new Padding(12, 20, 12, 12);
		chkList_CalculationModes.Name = "chkList_CalculationModes";
		chkList_CalculationModes.Size = new System.Drawing.Size(208, 64);
		chkList_CalculationModes.TabIndex = 1;
		// 
		// chkList_Metrics
		// 
		chkList_Metrics.CheckOnClick = true;
		chkList_Metrics.FormattingEnabled = true;
		chkList_Metrics.Location = new System.Drawing.Point(21, 153);
		chkList_Metrics.Margin = new Padding(12);
		chkList_Metrics.Name = "chkList_Metrics";
		chkList_Metrics.Size = new System.Drawing.Size(208, 214);
		chkList_Metrics.TabIndex = 2;
		// 
		// chkList_DescriptionFields
		// 
		chkList_DescriptionFields.CheckOnClick = true;
		chkList_DescriptionFields.FormattingEnabled = true;
		chkList_DescriptionFields.HorizontalScrollbar = true;
		chkList_DescriptionFields.Location = new System.Drawing.Point(253, 65);
		chkList_DescriptionFields.Margin = new Padding(12, 3, 12, 12);
		chkList_DescriptionFields.Name = "chkList_DescriptionFields";
		chkList_DescriptionFields.Size = new System.Drawing.Size(205, 154);
		chkList_DescriptionFields.TabIndex = 3;
		// 
		// Label1
		// 
		Label1.AutoSize = true;
		Label1.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		Label1.Location = new System.Drawing.Point(21, 50);
		Label1.Margin = new Padding(9, 6, 3, 0);
		Label1.Name = "Label1";
		Label1.Size = new System.Drawing.Size(38, 13);
		Label1.TabIndex = 47;
		Label1.Text = "Modes";
		// 
		// Label2
		// 
		Label2.AutoSize = true;
		Label2.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		Label2.Location = new System.Drawing.Point(21, 138);
		Label2.Margin = new Padding(3, 9, 3, 0);
		Label2.Name = "Label2";
		Label2.Size = new System.Drawing.Size(41, 13);
		Label2.TabIndex = 48;
		Label2.Text = "Metrics";
		// 
		// Label3
		// 
		Label3.AutoSize = true;
		Label3.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		Label3.Location = new System.Drawing.Point(250, 49);
		Label3.Name = "Label3";
		Label3.Size = new System.Drawing.Size(90, 13);
		Label3.TabIndex = 49;
		Label3.Text = "Description Fields";
		// 
		// chkList_Statistics
		// 
		chkList_Statistics.CheckOnClick = true;
		chkList_Statistics.FormattingEnabled = true;
		chkList_Statistics.Location = new System.Drawing.Point(482, 65);
		chkList_Statistics.Margin = new Padding(12, 3, 12, 12);
		chkList_Statistics.Name = "chkList_Statistics";
		chkList_Statistics.Size = new System.Drawing.Size(185, 214);
		chkList_Statistics.TabIndex = 4;
		// 
		// Label4
		// 
		Label4.AutoSize = true;
		Label4.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		Label4.Location = new System.Drawing.Point(479, 49);
		Label4.Name = "Label4";
		Label4.Size = new System.Drawing.Size(50, 13);
		Label4.TabIndex = 51;
		Label4.Text = "Statistics";
		// 
		// ScheduleNameTxtBox
		// 
		ScheduleNameTxtBox.Location = new System.Drawing.Point(72, 13);
		ScheduleNameTxtBox.Name = "ScheduleNameTxtBox";
		ScheduleNameTxtBox.Size = new System.Drawing.Size(558, 20);
		ScheduleNameTxtBox.TabIndex = 0;
		// 
		// Label5
		// 
		Label5.AutoSize = true;
		Label5.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		Label5.Location = new System.Drawing.Point(18, 16);
		Label5.Margin = new Padding(9, 6, 3, 0);
		Label5.Name = "Label5";
		Label5.Size = new System.Drawing.Size(34, 13);
		Label5.TabIndex = 53;
		Label5.Text = "Name";
		// 
		// ResetNameBtn
		// 
		ResetNameBtn.Image = Valrefen.Revit.My.Resources.Images.Reset_Small;
		ResetNameBtn.Location = new System.Drawing.Point(636, 10);
		ResetNameBtn.Name = "ResetNameBtn";
		ResetNameBtn.Size = new System.Drawing.Size(27, 24);
		ResetNameBtn.TabIndex = 54;
		ResetNameBtn.UseVisualStyleBackColor = true;
		// 
		// chkListRoomSpace
		// 
		chkListRoomSpace.CheckOnClick = true;
		chkListRoomSpace.FormattingEnabled = true;
		chkListRoomSpace.Location = new System.Drawing.Point(253, 244);
		chkListRoomSpace.Margin = new Padding(12, 12, 12, 3);
		chkListRoomSpace.Name = "chkListRoomSpace";
		chkListRoomSpace.Size = new System.Drawing.Size(205, 124);
		chkListRoomSpace.TabIndex = 55;
		// 
		// Label6
		// 
		Label6.AutoSize = true;
		Label6.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		Label6.Location = new System.Drawing.Point(250, 228);
		Label6.Margin = new Padding(3, 9, 3, 0);
		Label6.Name = "Label6";
		Label6.Size = new System.Drawing.Size(128, 13);
		Label6.TabIndex = 56;
		Label6.Text = "Room, Space Parameters";
		// 
		// ValrefenHelpButton1
		// 
		ValrefenHelpButton1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
		ValrefenHelpButton1.AutoSize = true;
		ValrefenHelpButton1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
		ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
		ValrefenHelpButton1.Location = new System.Drawing.Point(649, 345);
		ValrefenHelpButton1.Name = "ValrefenHelpButton1";
		ValrefenHelpButton1.ShowParentFormHelp = true;
		ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
		ValrefenHelpButton1.TabIndex = 27;
		// 
		// ScheduleCreatorForm
		// 
		AcceptButton = btnCreate;
		AutoScaleDimensions = new SizeF(6f, 13f);
		AutoScaleMode = AutoScaleMode.Font;
		AutoSize = true;
		AutoSizeMode = AutoSizeMode.GrowAndShrink;
		CancelButton = btnClose;
		ClientSize = new System.Drawing.Size(684, 380);
		Controls.Add(chkListRoomSpace);
		Controls.Add(ResetNameBtn);
		Controls.Add(Label5);
		Controls.Add(ScheduleNameTxtBox);
		Controls.Add(chkList_Statistics);
		Controls.Add(chkList_DescriptionFields);
		Controls.Add(chkList_Metrics);
		Controls.Add(chkList_CalculationModes);
		Controls.Add(ValrefenHelpButton1);
		Controls.Add(btnClose);
		Controls.Add(btnCreate);
		Controls.Add(Label3);
		Controls.Add(Label4);
		Controls.Add(Label1);
		Controls.Add(Label2);
		Controls.Add(Label6);
		FormBorderStyle = FormBorderStyle.FixedDialog;
		Name = "ScheduleCreatorForm";
		ShowIcon = false;
		Text = "Create Schedule";
		ResumeLayout(false);
		PerformLayout();
	}
}
