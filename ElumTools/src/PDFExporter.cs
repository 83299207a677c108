/*
 * Exports a set of views of a Revit document to PDF through ElumToolsResultPDFExport and can open
 * the result afterwards. The constructor builds default options whose file name embeds the current
 * UTC file time. ExportViewToPDF replaces those defaults when it is given options, creates the
 * target folder if needed, drops null views and prints.
 */
#nullable disable
using System.IO;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;

using Valrefen.Helios;
using Valrefen.Core;
using Valrefen.Revit;
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Linq;

namespace ElumTools;

#nullable enable

[SupportedOSPlatform("windows")]
public class PDFExporter
{
    public PDFExporter(Document doc)
    {
        _pdfOptions = new ElumToolsPDFExportOptions()
                        {
                            ExportQuality = PDFExportQualityType.DPI600,
                            ColorDepth = ColorDepthType.Color,
                            RasterQuality = RasterQualityType.Medium,
                            PaperFormat = DefaultPDFExportSettings.PaperFormat,
                            Combine = true,
                            OpenFile = true,
                            PaperOrientation = PageOrientationType.Landscape,
                            HideCropBoundaries = true,
                            HideReferencePlane = true,
                            HideScopeBoxes = true,
                            ViewLinksInBlue = false,
                            ZoomType = ZoomType.Zoom,
                            FileName = $"ElumToolsPdf{DateTime.UtcNow.ToFileTime()}"
                        };

        this.doc = doc;
    }
    private readonly Document doc;
    private ElumToolsPDFExportOptions _pdfOptions;
    private System.Windows.Forms.DialogResult _formResult;

    public void ExportViewToPDF(ElumToolsPDFExportOptions? pdfOptions)
    {
        if (pdfOptions is not null)
        {
            _pdfOptions = pdfOptions;
        }

        ElumToolsResultPDFExport ResultPdfExport = new ElumToolsResultPDFExport(pdfOptions);

        string FilePath = pdfOptions.FilePath;
        if (!Directory.Exists(FilePath))
        {
            Directory.CreateDirectory(FilePath);
        }

        List<View> viewsToExport = pdfOptions.Views.Where(v => v != null).ToList();

        string result = ResultPdfExport.Print(doc, viewsToExport, FilePath);
        // The file is opened only when Print returns a non-empty string. The path opened is
        // rebuilt from the options rather than taken from Print's result: for example, FilePath
        // Exports and FileName Report give Exports\Report.pdf.
        if (pdfOptions.OpenFile)
        {
            bool resulting = !string.IsNullOrEmpty(result);
            if (resulting)
            {
                try
                {
                    var info = new ProcessStartInfo(Path.Combine(FilePath, $"{pdfOptions.FileName}.pdf")) { UseShellExecute = true };
                    Process.Start(info);
                }
                catch (Exception e)
                {
                    e.Log("Failed to open PDF file");
                }
            }
        }
    }
}
