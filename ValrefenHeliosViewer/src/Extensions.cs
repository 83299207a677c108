/*
 * Keeps a dock panel's view id in its Tag property.
 */
using DevExpress.XtraBars.Docking;
using System.Runtime.Versioning;

namespace Valrefen.HeliosViewer;

[SupportedOSPlatform("windows")]
static class Extensions
{
	public static string? GetViewId(this DockPanel panel)
	{
		// Yields null if Tag is unset or holds something other than a string.
		return panel.Tag as string;
	}
	public static void SetViewId(this DockPanel panel, string? value)
	{
		panel.Tag = value;
	}
}
