/*
 * Holds the settings for exporting Revit views to PDF, each kept as a plain settable property. The
 * parameterless constructor and the three-argument one both start from SetDefaults, which fills
 * every option and creates a Desktop output folder as a side effect. The long constructor instead
 * assigns each value it is given, leaves FilePath unset and does not touch the file system. Views
 * starts as an empty list whichever constructor is used.
 */
using System;
using System.Collections.Generic;
using Autodesk.Revit.DB;

namespace Valrefen.Revit
{
    public class ElumToolsPDFExportOptions
    {
        public string FilePath { get; set; }

        public string FileName { get; set; }

        public PDFExportQualityType ExportQuality { get; set; }

        public bool Combine { get; set; }

        public RasterQualityType RasterQuality { get; set; }

        public ColorDepthType ColorDepth { get; set; }

        public bool HideUnreferencedViewTags { get; set; }

        public bool HideCropBoundaries { get; set; }

        public bool HideReferencePlane { get; set; }

        public bool MaskCoincidentLines { get; set; }

        public bool ReplaceHalftoneWithThinLines { get; set; }

        public bool AlwaysUseRaster { get; set; }

        public bool HideScopeBoxes { get; set; }

        public bool ViewLinksInBlue { get; set; }

        public ExportPaperFormat PaperFormat { get; set; }

        public PageOrientationType PaperOrientation { get; set; }

        public Autodesk.Revit.DB.ZoomType ZoomType { get; set; }

        public int ZoomPercentage { get; set; }

        public double OriginOffsetX { get; set; }

        public double OriginOffsetY { get; set; }

        public PaperPlacementType PaperPlacement { get; set; }

        public bool StopOnError { get; set; }

        public bool OpenFile { get; set; }

        public bool AppendViewName { get; set; }

        /// <summary>
        /// The initializer runs before any constructor body, so Views is an empty list rather than
        /// null unless a caller later assigns null.
        /// </summary>
        public List<View> Views { get; set; } = new();

        public ElumToolsPDFExportOptions()
        {
            SetDefaults();
        }

        /// <summary>
        /// Creates new export options with the given quality, paper format and combine setting, and default
        /// values for all other options.
        /// </summary>
        public ElumToolsPDFExportOptions(PDFExportQualityType exportQuality, ExportPaperFormat paperFormat, bool combine)
        {
            // SetDefaults runs first so the three arguments overwrite its values; reversing the
            // order would silently discard them and keep DPI600, Letter and true.
            SetDefaults();
            ExportQuality = exportQuality;
            PaperFormat = paperFormat;
            Combine = combine;
        }

        /// <summary>
        /// Creates new export options, initialized with the provided settings
        /// </summary>
        public ElumToolsPDFExportOptions(string fileName, PDFExportQualityType exportQuality, bool combine, RasterQualityType rasterQuality, ColorDepthType colorDepth, bool hideUnreferencedViewTags, bool hideCropBoundaries, bool hideReferencePlane, bool maskCoincidentLines, bool replaceHalftoneWithThinLines, bool alwaysUseRaster, ExportPaperFormat paperFormat, PageOrientationType paperOrientation, Autodesk.Revit.DB.ZoomType zoomType, bool hideScopeBoxes, double originOffsetX, double originOffsetY, PaperPlacementType paperPlacement, bool stopOnError, bool viewLinksInBlue, int zoomPercentage, bool openFile, bool appendViewName)
        {
            // SetDefaults is not called here, so FilePath stays null and no output folder is
            // created unless the caller sets FilePath afterwards.
            FileName = fileName;
            ExportQuality = exportQuality;
            Combine = combine;
            RasterQuality = rasterQuality;
            ColorDepth = colorDepth;
            HideUnreferencedViewTags = hideUnreferencedViewTags;
            HideCropBoundaries = hideCropBoundaries;
            HideReferencePlane = hideReferencePlane;
            MaskCoincidentLines = maskCoincidentLines;
            ReplaceHalftoneWithThinLines = replaceHalftoneWithThinLines;
            AlwaysUseRaster = alwaysUseRaster;
            PaperFormat = paperFormat;
            PaperOrientation = paperOrientation;
            ZoomType = zoomType;
            HideScopeBoxes = hideScopeBoxes;
            OriginOffsetX = originOffsetX;
            OriginOffsetY = originOffsetY;
            PaperPlacement = paperPlacement;
            StopOnError = stopOnError;
            ViewLinksInBlue = viewLinksInBlue;
            ZoomPercentage = zoomPercentage;
            OpenFile = openFile;
            AppendViewName = appendViewName;
        }

        private void SetDefaults()
        {
            // ToFileTime gives a count of 100-nanosecond intervals, so the default name is unique
            // only per clock reading; two instances created at the same reading get the same name.
            FileName = $"ElumToolsPdf{DateTime.UtcNow.ToFileTime()}";
            ExportQuality = PDFExportQualityType.DPI600;
            Combine = true;
            RasterQuality = RasterQualityType.High;
            ColorDepth = ColorDepthType.Color;
            HideUnreferencedViewTags = true;
            HideCropBoundaries = true;
            HideReferencePlane = true;
            MaskCoincidentLines = true;
            ReplaceHalftoneWithThinLines = true;
            AlwaysUseRaster = true;
            PaperFormat = ExportPaperFormat.Letter;
            PaperOrientation = PageOrientationType.Auto;
            ZoomType = Autodesk.Revit.DB.ZoomType.FitToPage;
            HideScopeBoxes = true;
            OriginOffsetX = 0;
            OriginOffsetY = 0;
            PaperPlacement = PaperPlacementType.Center;
            StopOnError = true;
            ViewLinksInBlue = true;
            // The default is 100 while ZoomType is FitToPage, so a caller switching ZoomType keeps
            // a full-size zoom unless this is also changed.
            ZoomPercentage = 100;
            OpenFile = true;
            AppendViewName = true;
            // Assigned last and resolved afresh on every default construction, so each such
            // constructor call checks the disk and may create a folder.
            FilePath = GetOutputFolder();
        }

        public string GetOutputFolder()
        {
            // Joins the current user's Desktop path with a fixed subfolder name, so every instance
            // resolves to the same folder.
            string outputFolder = System.IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "ElumTools_PDFs");

            // CreateDirectory also succeeds on an existing folder, so this check only skips a
            // redundant call. A failure to create the folder is thrown from here and, through
            // SetDefaults, out of the constructor.
            if (!System.IO.Directory.Exists(outputFolder))
            {
                System.IO.Directory.CreateDirectory(outputFolder);
            }

            // The same path is returned whether the folder already existed or was just created;
            // public callers get the same check-and-create behaviour.
            return outputFolder;
        }
    }
}
