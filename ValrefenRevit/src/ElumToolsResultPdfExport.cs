/*
 * Exports a list of Revit views to PDF using settings held in an options object passed at
 * construction. Print checks its arguments, copies the stored settings into Revit's PDF export
 * options, and then takes one of two paths. If combining is requested or there is only one view,
 * it exports all views in one call as a single file. Otherwise it exports each view on its own,
 * appending the view name to the base file name. A FileAccessException is shown in a message box
 * instead of being thrown, so the remaining views are still attempted.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.Exceptions;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Windows;
using ArgumentException = System.ArgumentException;
using ArgumentNullException = System.ArgumentNullException;
using MessageBox = System.Windows.Forms.MessageBox;
using MessageBoxButton = System.Windows.Forms.MessageBoxButtons;
using MessageBoxImage = System.Windows.Forms.MessageBoxIcon;

namespace Valrefen.Revit
{
	public class ElumToolsResultPDFExport
	{
		private readonly ElumToolsPDFExportOptions _options;
		public ElumToolsResultPDFExport(ElumToolsPDFExportOptions options)
		{
			_options = options;
		}

		/// <summary>
		/// Exports views to PDF,the method below can handle 3 scenarios
		/// </summary>
		public string Print(Document document, IList<View> views, string outputFolder)
		{
			if (document == null)
				throw new ArgumentNullException(nameof(document));
			if (views == null || views.Count == 0)
				throw new ArgumentException("No views specified for PDF export.");
			if (string.IsNullOrWhiteSpace(outputFolder))
				throw new ArgumentException("Output folder is required.");

			var pdfOptions = new PDFExportOptions
			{
				FileName = _options.FileName,
				ExportQuality = _options.ExportQuality,
				Combine = _options.Combine,
				RasterQuality = _options.RasterQuality,
				ColorDepth = _options.ColorDepth,
				HideUnreferencedViewTags = _options.HideUnreferencedViewTags,
				HideCropBoundaries = _options.HideCropBoundaries,
				HideReferencePlane = _options.HideReferencePlane,
				MaskCoincidentLines = _options.MaskCoincidentLines,
				ReplaceHalftoneWithThinLines = _options.ReplaceHalftoneWithThinLines,
				AlwaysUseRaster = _options.AlwaysUseRaster,
				PaperFormat = _options.PaperFormat,
				PaperOrientation = _options.PaperOrientation,
				ZoomType = _options.ZoomType,
				HideScopeBoxes = _options.HideScopeBoxes,
				OriginOffsetX = _options.OriginOffsetX,
				OriginOffsetY = _options.OriginOffsetY,
				PaperPlacement = _options.PaperPlacement,
				StopOnError = _options.StopOnError,
				ViewLinksInBlue = _options.ViewLinksInBlue,
				ZoomPercentage = _options.ZoomPercentage
			};

			// A single view also takes this branch, so it yields one file named exactly FileName
			// instead of FileName plus the view name.
			if (_options.Combine || views.Count == 1)
			{
				// single PDF (combined) — export all views into the directory; Revit will produce a combined or a single PDF.
				try
				{
					pdfOptions.FileName = _options.FileName;
					// Forced to true even when _options.Combine is false, which happens here only
					// in the single-view case.
					pdfOptions.Combine = true;
					var viewIds = new List<ElementId>(views.Select(v => v.Id));
					document.Export(outputFolder, viewIds, pdfOptions);
				}
				catch (FileAccessException ex)
				{
					MessageBox.Show("Failed to export PDF: " + ex.Message, "Export Error", MessageBoxButton.OK, MessageBoxImage.Error);
				}
				// The catch does not rethrow, so this name is returned whether or not the export
				// raised a FileAccessException.
				return pdfOptions.FileName;
			}

			// Multiple PDFs (not combined) — export each view separately. Set FileName per view if needed.
			foreach (var view in views)
			{
				try
				{
					// pdfOptions is reused on every pass, so FileName is overwritten each time;
					// for example, base "Report_" and view "Level 1" give "Report_Level 1".
					pdfOptions.FileName = _options.FileName + view.Name;
					var viewIds = new List<ElementId> { view.Id };
					document.Export(outputFolder, viewIds, pdfOptions);
				}
				catch (FileAccessException ex)
				{
					MessageBox.Show("Failed to export PDF: " + ex.Message, "Export Error", MessageBoxButton.OK, MessageBoxImage.Error);
				}
			}

			// An empty string tells the caller that one file was attempted per view and there is
			// no single file name.
			return string.Empty;
		}
	}
}
