/*
 * Stores per-user window layout for two dialogs: a restore flag, the saved bounds and the window
 * state for each, kept through ApplicationSettingsBase under one shared instance. Each getter
 * reads the settings indexer by a string key and converts the value, and each setter writes under
 * the same key, so that key must stay identical in both accessors.
 */
using System.Configuration;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Valrefen.Revit;

[global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.1.0.0")]
internal sealed class DialogSettings : ApplicationSettingsBase
{
	/// <summary>
	/// SettingsBase.Synchronized wraps the new instance so every caller reaching it through Default
	/// shares one thread-synchronized object.
	/// </summary>
	private static DialogSettings defaultInstance = (DialogSettings)SettingsBase.Synchronized(new DialogSettings());

	public static DialogSettings Default => defaultInstance;

	[UserScopedSetting]
	[DebuggerNonUserCode]
	[DefaultSettingValue("False")]
	public bool MaterialMapForm_Restore
	{
		get
		{
			return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(this["MaterialMapForm_Restore"]);
		}
		set
		{
			this["MaterialMapForm_Restore"] = value;
		}
	}

	[UserScopedSetting]
	[DebuggerNonUserCode]
	[DefaultSettingValue("0, 0, 0, 0")]
	public Rectangle MaterialMapForm_Position
	{
		get
		{
			return (Rectangle)this["MaterialMapForm_Position"];
		}
		set
		{
			this["MaterialMapForm_Position"] = value;
		}
	}

	[UserScopedSetting]
	[DebuggerNonUserCode]
	[DefaultSettingValue("Normal")]
	public FormWindowState MaterialMapForm_WindowState
	{
		get
		{
			// The stored value goes through an integer before the enum cast, so it holds a
			// FormWindowState member's numeric value.
			return (FormWindowState)global::Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(this["MaterialMapForm_WindowState"]);
		}
		set
		{
			this["MaterialMapForm_WindowState"] = value;
		}
	}

	[UserScopedSetting]
	[DebuggerNonUserCode]
	[DefaultSettingValue("False")]
	public bool LuminaireManagerForm_Restore
	{
		get
		{
			return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(this["LuminaireManagerForm_Restore"]);
		}
		set
		{
			this["LuminaireManagerForm_Restore"] = value;
		}
	}

	[UserScopedSetting]
	[DebuggerNonUserCode]
	[DefaultSettingValue("0, 0, 0, 0")]
	public Rectangle LuminaireManagerForm_Position
	{
		get
		{
			return (Rectangle)this["LuminaireManagerForm_Position"];
		}
		set
		{
			this["LuminaireManagerForm_Position"] = value;
		}
	}

	/// <summary>
	/// Uses the same defaults and conversions as the MaterialMapForm settings, under separate keys.
	/// </summary>
	[UserScopedSetting]
	[DebuggerNonUserCode]
	[DefaultSettingValue("Normal")]
	public FormWindowState LuminaireManagerForm_WindowState
	{
		get
		{
			return (FormWindowState)global::Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(this["LuminaireManagerForm_WindowState"]);
		}
		set
		{
			this["LuminaireManagerForm_WindowState"] = value;
		}
	}
}
