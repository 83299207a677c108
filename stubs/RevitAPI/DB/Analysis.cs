// Stands in for the Revit API (Autodesk.Revit.DB.Analysis): a spatial field manager per view keeping result primitives, and display styles as settings.
namespace Autodesk.Revit.DB.Analysis
{
    public class AnalysisResultSchema
    {
        public AnalysisResultSchema(string name, string description) { Name = name; Description = description; }
        public string Name { get; set; }
        public string Description { get; set; }
        internal IList<string> UnitNames = new List<string>();
        internal IList<double> Multipliers = new List<double>();
        public int CurrentUnits { get; set; }
        public void SetUnits(IList<string> names, IList<double> multipliers)
        {
            if (names.Count != multipliers.Count || names.Count == 0) throw new Exceptions.ArgumentException("Names and multipliers must have the same, non-zero count.");
            UnitNames = names.ToList(); Multipliers = multipliers.ToList();
        }
    }

    /// <summary>
    /// Only the XYZ and UV kinds exist here; Revit also has FieldDomainPointsByParameter for points
    /// given by curve parameters.
    /// </summary>
    public abstract class FieldDomainPoints { }
    public class FieldDomainPointsByXYZ : FieldDomainPoints { public FieldDomainPointsByXYZ(IList<XYZ> points) { Points = points.ToList(); } internal readonly List<XYZ> Points; }
    public class FieldDomainPointsByUV : FieldDomainPoints { public FieldDomainPointsByUV(IList<UV> points) { Points = points.ToList(); } internal readonly List<UV> Points; }
    public class ValueAtPoint { public ValueAtPoint(IList<double> values) { Values = values.ToList(); } internal readonly List<double> Values; }
    public class FieldValues { public FieldValues(IList<ValueAtPoint> values) { Values = values.ToList(); } internal readonly List<ValueAtPoint> Values; }

    // The analysis results of one view: primitives (points or a face) with their values per registered result schema.
    public class SpatialFieldManager : Element
    {
        internal class Primitive { public Reference Face; public Transform Transform; public FieldDomainPoints Points; public FieldValues Values; public int Result; }
        internal readonly Dictionary<int, Primitive> Primitives = new Dictionary<int, Primitive>();
        readonly List<AnalysisResultSchema> results = new List<AnalysisResultSchema>();
        int nextPrimitive;
        Element legend;
        public int NumberOfMeasurements { get; private set; } = 1;
        public bool LegendShowConfigurationName { get; set; } = true;

        public static SpatialFieldManager GetSpatialFieldManager(View view) =>
            view.Document.Elements.OfType<SpatialFieldManager>().FirstOrDefault(m => m.OwnerViewId == view.Id);

        public static SpatialFieldManager CreateSpatialFieldManager(View view, int numberOfMeasurements)
        {
            if (GetSpatialFieldManager(view) != null) throw new Exceptions.InvalidOperationException("The view already has a spatial field manager.");
            var m = view.Document.AddElement(new SpatialFieldManager { Name = "Spatial Field Manager", OwnerViewId = view.Id, NumberOfMeasurements = numberOfMeasurements }, BuiltInCategory.OST_AnalysisDisplayStyle);
            m.legend = view.Document.AddElement(new Element { Name = "Legend", OwnerViewId = view.Id, Location = new LocationPoint { Point = XYZ.Zero } }, BuiltInCategory.OST_AnalysisDisplayStyle);
            return m;
        }

        /// <summary>
        /// Any schema is accepted here, even one whose name is already registered, which Revit
        /// refuses with an ArgumentException.
        /// </summary>
        public int RegisterResult(AnalysisResultSchema resultSchema) { results.Add(resultSchema); return results.Count - 1; }
        public IList<int> GetRegisteredResults() => Enumerable.Range(0, results.Count).ToList();
        public AnalysisResultSchema GetResultSchema(int idx) => results[idx];
        public int AddSpatialFieldPrimitive() => AddSpatialFieldPrimitive((Reference)null, Transform.Identity);
        public int AddSpatialFieldPrimitive(Reference reference) => AddSpatialFieldPrimitive(reference, Transform.Identity);
        public int AddSpatialFieldPrimitive(Reference reference, Transform trf) { Primitives[nextPrimitive] = new Primitive { Face = reference, Transform = trf }; return nextPrimitive++; }
        public int AddSpatialFieldPrimitive(Face face, Transform trf) => AddSpatialFieldPrimitive(face.Reference ?? new Reference(this, face, null), trf);
        public void RemoveSpatialFieldPrimitive(int idx) { if (!Primitives.Remove(idx)) throw new Exceptions.ArgumentException("No primitive with this index."); }
        public void UpdateSpatialFieldPrimitive(int idx, FieldDomainPoints fieldDomainPoints, FieldValues fieldValues, int resultIndex)
        {
            if (!Primitives.TryGetValue(idx, out var p)) throw new Exceptions.ArgumentException("No primitive with this index.");
            int count = fieldDomainPoints is FieldDomainPointsByXYZ x ? x.Points.Count : ((FieldDomainPointsByUV)fieldDomainPoints).Points.Count;
            // Here only the counts of points and values must match; Revit also requires each
            // point's value count to equal NumberOfMeasurements.
            if (count != fieldValues.Values.Count) throw new Exceptions.ArgumentException("The numbers of points and values differ.");
            if (resultIndex < 0 || resultIndex >= results.Count) throw new Exceptions.ArgumentException("The result index is not registered.");
            p.Points = fieldDomainPoints; p.Values = fieldValues; p.Result = resultIndex;
        }
        public void Clear() { Primitives.Clear(); }
        public Element GetLegend() => legend;
    }

    public enum AnalysisDisplayStyleColorSettingsType { GradientColor, SolidColorRanges }
    public enum AnalysisDisplayStyleMarkerType { Square, Circle, Triangle }
    public enum AnalysisDisplayStyleMarkerTextLabelType { ShowAll, ShowNone }

    public class AnalysisDisplayColorEntry
    {
        public AnalysisDisplayColorEntry(Color color) { Color = color; }
        public Color Color { get; set; }
    }

    public class AnalysisDisplayColorSettings
    {
        List<AnalysisDisplayColorEntry> intermediate = new List<AnalysisDisplayColorEntry>();
        public AnalysisDisplayStyleColorSettingsType ColorSettingsType { get; set; }
        public Color MinColor { get; set; } = new Color(0, 0, 255);
        public Color MaxColor { get; set; } = new Color(255, 0, 0);
        public IList<AnalysisDisplayColorEntry> GetIntermediateColors() => intermediate.ToList();
        public void SetIntermediateColors(IList<AnalysisDisplayColorEntry> map) => intermediate = map.ToList();
    }

    public class AnalysisDisplayLegendSettings
    {
        public bool ShowLegend { get; set; } = true;
        public ElementId HeadingTextTypeId { get; set; } = ElementId.InvalidElementId;
        public ElementId TextTypeId { get; set; } = ElementId.InvalidElementId;
        public double Rounding { get; set; }
    }

    public class AnalysisDisplayMarkersAndTextSettings
    {
        public ElementId TextTypeId { get; set; } = ElementId.InvalidElementId;
        public double MarkerSize { get; set; } = 0.01;
        public double Rounding { get; set; }
        public AnalysisDisplayStyleMarkerType MarkerType { get; set; }
        public AnalysisDisplayStyleMarkerTextLabelType TextLabelType { get; set; }
    }

    public class AnalysisDisplayColoredSurfaceSettings
    {
        public bool ShowContourLines { get; set; }
        public bool ShowGridLines { get; set; }
    }

    public class AnalysisDisplayStyle : Element
    {
        AnalysisDisplayColoredSurfaceSettings surface;
        AnalysisDisplayMarkersAndTextSettings markers;
        AnalysisDisplayColorSettings colors;
        AnalysisDisplayLegendSettings legend;
        static AnalysisDisplayStyle Create(Document document, string name, AnalysisDisplayColorSettings colorSettings, AnalysisDisplayLegendSettings legendSettings)
        {
            if (document.Elements.OfType<AnalysisDisplayStyle>().Any(s => s.Name == name)) throw new Exceptions.ArgumentException("A display style with this name exists.");
            return document.AddElement(new AnalysisDisplayStyle { Name = name, colors = colorSettings, legend = legendSettings }, BuiltInCategory.OST_AnalysisDisplayStyle);
        }
        public static AnalysisDisplayStyle CreateAnalysisDisplayStyle(Document document, string name, AnalysisDisplayColoredSurfaceSettings coloredSurfaceSettings, AnalysisDisplayColorSettings colorSettings, AnalysisDisplayLegendSettings legendSettings) =>
            Create(document, name, colorSettings, legendSettings).With(s => s.surface = coloredSurfaceSettings);
        public static AnalysisDisplayStyle CreateAnalysisDisplayStyle(Document document, string name, AnalysisDisplayMarkersAndTextSettings markersAndTextSettings, AnalysisDisplayColorSettings colorSettings, AnalysisDisplayLegendSettings legendSettings) =>
            Create(document, name, colorSettings, legendSettings).With(s => s.markers = markersAndTextSettings);
        public bool HasColoredSurfaceSettings() => surface != null;
        public bool HasMarkersAndTextSettings() => markers != null;
        public AnalysisDisplayMarkersAndTextSettings GetMarkersAndTextSettings() => markers;
        public void SetMarkersAndTextSettings(AnalysisDisplayMarkersAndTextSettings settings) => markers = settings;
        public AnalysisDisplayColorSettings GetColorSettings() => colors;
        public AnalysisDisplayLegendSettings GetLegendSettings() => legend;
        public void SetLegendSettings(AnalysisDisplayLegendSettings settings) => legend = settings;
    }
}
