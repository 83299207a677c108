/*
 * Runs a Revit CustomExporter walk over one or more 3D views and feeds the surfaces, meshes,
 * luminaires and calculation-point elements it meets into an export object, then finalizes that
 * export and, if the luminaires pass validation, opens a calculation viewer on it. The static
 * Calculate builds a context and calls, in order, InitializeEnvironment, exporter.Export (which
 * drives the IExportContext callbacks), FinalizeEnvironment, ValidateLuminaires and
 * LaunchCalculationViewer; Status records how far it got. During the walk, stacks of documents and
 * transforms follow nesting into links and instances. OnElementBegin sets per-element state
 * (luminaire, buffered surfaces, exterior faces, material) and OnElementEnd flushes and clears it.
 * Faces of luminaires are buffered until element end; all other faces are written at once with a
 * daylight type.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using System.Xml;

using Autodesk.Revit.DB;

using Valrefen.Core;
using Valrefen.Graphics;
using Valrefen.Revit;
using Valrefen.Helios;
using Valrefen.HeliosViewer;
using Valrefen.Licensing;
using Valrefen.WeatherData;
using InstanceNode = Autodesk.Revit.DB.InstanceNode;


namespace ElumTools
{
    /// <summary>
    /// Implements Revit's IExportContext. Each callback is a private method, and an explicit
    /// interface member forwards to it.
    /// </summary>
    [SupportedOSPlatform("windows")]
    class CalculateViewExportContext : IExportContext
    {
        /// <summary>
        /// Statuses in the order this class sets them: Initialized, Started, Finished, Finalized,
        /// Succeeded; Failed replaces the status when a step fails.
        /// </summary>
        internal enum ExportStatus
        {
            None,
            Initialized,
            Started,
            Finished,
            Finalized,
            Succeeded,
            Failed,
            Canceled
        }

        /// <summary>
        /// Host document; it sits at the bottom of DocumentsStack.
        /// </summary>
        Document Document;
        /// <summary>
        /// Holds the host document and every link document entered, each mapped to itself; entries
        /// are never removed.
        /// </summary>
        Dictionary<Document, Document> Documents =
            new Dictionary<Document, Document>();
        /// <summary>
        /// The top entry is the document whose elements are being visited. OnLinkBegin pushes and
        /// OnLinkEnd pops.
        /// </summary>
        Stack<Document> DocumentsStack = new Stack<Document>();
        /// <summary>
        /// The top entry maps the current link or instance coordinates into host coordinates. Each
        /// push multiplies the parent transform by the node's transform.
        /// </summary>
        Stack<Transform> TransformsStack = new Stack<Transform>();
        /// <summary>
        /// Keyed by family type UniqueId, so every instance of one type shares the first
        /// LuminaireFamilySymbol built for that type.
        /// </summary>
        Dictionary<string, LuminaireFamilySymbol> SymbolsCache =
            new Dictionary<string, LuminaireFamilySymbol>();

        /// <summary>
        /// Each luminaire completed in LuminaireEnd; ValidateLuminaires compares them with the host
        /// document.
        /// </summary>
        List<LuminaireFamilyInstance> LuminaireInstances =
            new List<LuminaireFamilyInstance>();
        /// <summary>
        /// Collected during the walk but exported only in FinalizeEnvironment, and only those with
        /// a non-null series.
        /// </summary>
        List<CalcPointsDefinitionInstance> CalcPointsInstances =
            new List<CalcPointsDefinitionInstance>();

        string CalculationName;
        string CalculationDescription;
        /// <summary>
        /// Created in Start and stopped in Finish, then resumed around FinalizeEnvironment, so it
        /// covers both the walk and finalization.
        /// </summary>
        Stopwatch Watch;

        /// <summary>
        /// Surfaces from the current element's faces; OnElementEnd adds it to TotalSurfaceCount and
        /// resets it, except for calc-points elements.
        /// </summary>
        int ElementSurfaceCount = 0;
        int TotalSurfaceCount = 0;

        /// <summary>
        /// Set while inside a link. LuminaireBegin ignores luminaires found in linked documents.
        /// </summary>
        bool CurrentDocumentIsLink;
        ViewWrapper CurrentView = null;
        HeliosExport Export = null;
        Element CurrentElement = null;
        /// <summary>
        /// True when the element is a link instance or InitializeExportElement handled it;
        /// OnElementEnd then skips FinalizeParseElement.
        /// </summary>
        bool CurrentElementParsed = false;

        /// <summary>
        /// Cached conversion of the top of TransformsStack, refreshed on every push and pop.
        /// </summary>
        Transform3 CurrentTransform = null;

        internal ExportStatus Status { get; private set; }

        List<ISurfaceGeometry> CurrentElementSurfaces = null;

        /// <summary>
        /// Computed lazily, only in daylighting mode with an interior view daylight function;
        /// otherwise it stays null, and every face takes the view's daylight function. OnElementEnd
        /// resets it.
        /// </summary>
        List<Face> CurrentElementExteriorFaces
        {
            get
            {
                if (_CurrentElementExteriorFaces == null)
                {
                    if (Export.CalculationMode == CalculationMode.Daylighting &&
                       CurrentView.DaylightFunction == Valrefen.Core.SurfaceDaylightType.Interior)
                    {
                        _CurrentElementExteriorFaces = GetExteriorFaces(CurrentElement)?.ToList();
                    }
                }
                return _CurrentElementExteriorFaces;
            }
        }
        List<Face> _CurrentElementExteriorFaces = null;
        LuminaireFamilyInstance CurrentLuminaireInstance = null;
        /// <summary>
        /// Light nodes gathered for the current luminaire. It is null for other elements, so
        /// OnLight drops their lights.
        /// </summary>
        List<FbxLightSource> CurrentLuminaireSources = null;
        /// <summary>
        /// Set for calc-points definition or result elements, so that OnElementEnd skips all export
        /// finalization for them.
        /// </summary>
        bool ExportingCalcPoints = false;
        /// <summary>
        /// Last material reported by OnMaterial, passed to ParseMesh; cleared at element end.
        /// </summary>
        ElementId CurrentMaterialId = null;

        /// <summary>
        /// With isolate set, runs one calculation per view, named after that view, and returns
        /// Failed at the first one that does not succeed; earlier views stay calculated. Otherwise
        /// it runs one joint calculation: views "A" and "B" give the name "Combined" and the
        /// description "A; B", and a single view "A" gives "A" for both.
        /// </summary>
        internal static ExportStatus Calculate(
            Document doc,
            IEnumerable<View3D> views,
            bool isolate,
            CalculationMode calcMode,
            HR_DisplayComponent lightComponent)
        {
            if (isolate)
            {
                foreach (View3D view in views)
                {
                    if (Calculate(doc, new ElementId[] { view.Id }, view.Name, view.Name, calcMode, lightComponent)
                        != ExportStatus.Succeeded)
                    {
                        return ExportStatus.Failed;
                    }
                }
                return ExportStatus.Succeeded;
            }

            List<ElementId> viewIds = views.Select(v => v.Id).ToList();
            string name = views.Count() == 1 ? views.First().Name : "Combined";
            string description = string.Join("; ", views.Select(v => v.Name));
            return Calculate(doc, viewIds, name, description, calcMode, lightComponent);
        }

        /// <summary>
        /// Status ends as Failed if a step fails, Finalized if luminaire validation declines, and
        /// Succeeded once the viewer opens. The viewer is launched only after a successful
        /// finalize.
        /// </summary>
        internal static ExportStatus Calculate(
            Document doc,
            IList<ElementId> viewIds,
            string name,
            string description,
            CalculationMode calcMode,
            HR_DisplayComponent lightComponent)
        {
            CalculateViewExportContext context = new CalculateViewExportContext(doc, name, description, calcMode, lightComponent);
            context.InitializeEnvironment();

            CustomExporter exporter = new CustomExporter(doc, context);
            exporter.Export(viewIds);

            context.FinalizeEnvironment();
            if (context.Status == ExportStatus.Finalized &&
                context.ValidateLuminaires(doc))
            {
                context.LaunchCalculationViewer();
            }
            return context.Status;
        }

        /// <summary>
        /// A daylight-only calculation skips the checks. Otherwise the host document's luminaires
        /// are compared with those collected. The list it returns goes to two handlers, and either
        /// returning false blocks the viewer.
        /// </summary>
        bool ValidateLuminaires(Document hostDocument)
        {
            if (Export.Daylighting.DaylightEnabled && !Export.Daylighting.ElectricEnabled)
                return true;

            IReadOnlyList<LuminaireFamilyInstance> invisibleLuminaires = hostDocument.GetLuminaireFamilyInstancesWithLightSources(LuminaireInstances);

            if (!Export.HandleInvisibleLuminaires(invisibleLuminaires, LuminaireInstances, CalculationName))
                return false;

            return Export.HandleInvalidLuminaires(invisibleLuminaires, LuminaireInstances, CalculationName);
        }

        /// <summary>
        /// Initialize runs before InitializeHeliosExport, so the stacks are seeded before export
        /// settings are built from Document.
        /// </summary>
        internal CalculateViewExportContext(
            Document document,
            string calculationName,
            string calculationDescription,
            CalculationMode calcMode,
            HR_DisplayComponent lightComponent)
        {
            Document = document;
            CalculationName = calculationName;
            CalculationDescription = calculationDescription;

            Initialize();
            InitializeHeliosExport(calcMode, lightComponent);
        }

        /// <summary>
        /// Seeds both stacks with the host document and the identity transform, so Peek always has
        /// a value. Link and instance end callbacks pop only what their begin callbacks pushed.
        /// </summary>
        void Initialize()
        {
            Status = ExportStatus.None;
            Documents.Clear();
            Documents[Document] = Document;
            DocumentsStack.Clear();
            DocumentsStack.Push(Document);
            TransformsStack.Push(Transform.Identity);
            CurrentTransform = TransformsStack.Peek().ToTransform3();
        }

        /// <summary>
        /// Uses the active view's phase at first; OnViewBegin later replaces it with each exported
        /// view's phase.
        /// </summary>
        void InitializeHeliosExport(CalculationMode calcMode, HR_DisplayComponent lightComponent)
        {
            List<LinkedDocumentInfo> links = Document.GetLoadedLinkedDocuments();
            Phase phase = Document.ActiveView.GetPhase();
            CalculationSettings calcSettings = ApplicationData.Settings.Calculation;
            HeliosExportSettings exportSettings = new HeliosExportSettings(Document, links, phase, calcSettings, CalculationName, CalculationDescription, calcMode, lightComponent);

            Export = HeliosExport.Create(exportSettings);
        }

        internal void InitializeEnvironment()
        {
            if (Export.InitializeEnvironment())
            {
                Status = ExportStatus.Initialized;
            }
            else
            {
                Status = ExportStatus.Failed;
            }
        }

        /// <summary>
        /// Calc points are exported after the whole walk and before the export is finalized.
        /// </summary>
        internal void FinalizeEnvironment()
        {
            Watch.Start();

            foreach (CalcPointsDefinitionInstance instance in CalcPointsInstances.Where(x => x.CalcPointsSeries != null))
                Export.ExportCalcPoints(instance);

            if (Export.FinalizeEnvironment())
            {
                Status = ExportStatus.Finalized;
            }
            else
            {
                Status = ExportStatus.Failed;
            }

            Watch.Stop();
        }

        internal void LaunchCalculationViewer()
        {
            if (HeliosExport.OpenCalculationViewerNewCalculation(Export, false))
            {
                Status = ExportStatus.Succeeded;
            }
            else
            {
                Status = ExportStatus.Failed;
            }
        }

        /// <summary>
        /// Called by the exporter before any node. It refuses to start unless InitializeEnvironment
        /// succeeded.
        /// </summary>
        bool Start()
        {
            Watch = Stopwatch.StartNew();

            if (Status == ExportStatus.Initialized)
            {
                Status = ExportStatus.Started;
                return true;
            }

            Status = ExportStatus.Failed;
            return false;
        }
        bool IExportContext.Start() => Start();

        void Finish()
        {
            Status = ExportStatus.Finished;
            Watch.Stop();
        }
        void IExportContext.Finish() => Finish();

        /// <summary>
        /// The view element is looked up in the document on top of the stack. Its phase then
        /// overrides the calculation phase in the export settings.
        /// </summary>
        RenderNodeAction OnViewBegin(ViewNode node)
        {
            CurrentView = ViewWrapper.Create(DocumentsStack.Peek().GetElement(node.ViewId) as View3D);
            Export.ExportSettings = Export.ExportSettings.WithCalculationPhase(CurrentView.Phase);
            Export.AddDependencyOriginatingElement(CurrentView.View);
            return RenderNodeAction.Proceed;
        }
        RenderNodeAction IExportContext.OnViewBegin(ViewNode node) => OnViewBegin(node);

        void OnViewEnd(ElementId elementId)
        {
        }
        void IExportContext.OnViewEnd(ElementId elementId) => OnViewEnd(elementId);

        /// <summary>
        /// The new top is the parent transform times the link transform. With an identity parent
        /// and a link offset of (10,0,0), a link point (1,2,0) maps to (11,2,0) in host
        /// coordinates.
        /// </summary>
        RenderNodeAction OnLinkBegin(LinkNode node)
        {
            Document doc = node.GetDocument();
            DocumentsStack.Push(doc);
            CurrentDocumentIsLink = true;
            Documents[doc] = doc;
            TransformsStack.Push(TransformsStack.Peek().Multiply(node.GetTransform()));
            CurrentTransform = TransformsStack.Peek().ToTransform3();
            return RenderNodeAction.Proceed;
        }
        RenderNodeAction IExportContext.OnLinkBegin(LinkNode node) => OnLinkBegin(node);

        /// <summary>
        /// Pops the link document and transform, and restores the cached transform of the enclosing
        /// level.
        /// </summary>
        void OnLinkEnd(LinkNode node)
        {
            Document doc = DocumentsStack.Pop();
            CurrentDocumentIsLink = false;
            TransformsStack.Pop();
            CurrentTransform = TransformsStack.Peek().ToTransform3();
        }
        void IExportContext.OnLinkEnd(LinkNode node) => OnLinkEnd(node);

        /// <summary>
        /// Link instance elements proceed, so their link nodes are visited. Calc-points elements
        /// are recorded and skipped entirely. LuminaireBegin must precede ElementSurfacesBegin,
        /// because buffering depends on CurrentLuminaireInstance. Then InitializeExportElement or
        /// InitializeParseElement may take over the element, which returns Skip; otherwise Proceed
        /// lets Revit deliver its instance, face, mesh and light nodes.
        /// </summary>
        RenderNodeAction OnElementBegin(ElementId elementId)
        {
            CurrentElement = DocumentsStack.Peek().GetElement(elementId);

            if (CurrentElement.Category.Id.Value == (long)BuiltInCategory.OST_RvtLinks)
            {
                CurrentElementParsed = true;
                return RenderNodeAction.Proceed;
            }
            else if (ExportCalcPoints())
            {
                ExportingCalcPoints = true;
                return RenderNodeAction.Skip;
            }

            ExportingCalcPoints = false;
            bool parsed = false;

            LuminaireBegin();
            ElementSurfacesBegin();

            CurrentElementParsed = false;
            Export.InitializeExportElement(CurrentElement, TransformsStack.Peek(), ref CurrentElementParsed);

            if (CurrentElementParsed)
            {
                return RenderNodeAction.Skip;
            }

            Transform transform = TransformsStack.Peek();
            Export.InitializeParseElement(CurrentElement, ref transform, ref parsed);

            if (parsed)
            {
                return RenderNodeAction.Skip;
            }

            return RenderNodeAction.Proceed;
        }
        RenderNodeAction IExportContext.OnElementBegin(ElementId elementId) => OnElementBegin(elementId);

        /// <summary>
        /// LuminaireEnd must run before the luminaire is handed to the export, and buffered
        /// surfaces are flushed before the element is finalized. FinalizeExportElement receives
        /// !parsed. Per-element state is cleared for every element, so the next one starts fresh.
        /// </summary>
        void OnElementEnd(ElementId elementId)
        {
            bool parsed = false;

            if (!ExportingCalcPoints)
            {
                if (LuminaireEnd())
                    Export.SetCurrentLuminaireInstanceWithSources(CurrentLuminaireInstance);
                ElementSurfacesEnd();

                if (!CurrentElementParsed)
                {
                    Transform transform = TransformsStack.Peek();
                    Export.FinalizeParseElement(CurrentElement, ref transform, ref parsed);
                }
                Export.FinalizeExportElement(CurrentElement, !parsed);
                TotalSurfaceCount += ElementSurfaceCount;
                ElementSurfaceCount = 0;
            }
            CurrentLuminaireInstance = null;
            CurrentLuminaireSources = null;
            CurrentElementSurfaces = null;
            _CurrentElementExteriorFaces = null;
            CurrentMaterialId = null;
            ExportingCalcPoints = false;
        }
        void IExportContext.OnElementEnd(ElementId elementId) => OnElementEnd(elementId);

        /// <summary>
        /// Returns true for both definition and results elements, but only definitions are stored
        /// for later export.
        /// </summary>
        bool ExportCalcPoints()
        {
            CalcPointsDefinitionInstance instance = CalcPointsDefinitionInstance.Create(CurrentElement);

            if (instance != null)
            {
                CalcPointsInstances.Add(instance);
                return true;
            }
            else
            {
                CalcPointsResultsInstance resultsInstance = CalcPointsResultsInstance.Create(CurrentElement);
                if (resultsInstance == null)
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Only host-document elements become luminaires; their light source list starts empty
        /// here.
        /// </summary>
        bool LuminaireBegin()
        {
            if (!CurrentDocumentIsLink)
            {
                if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(CurrentElement))
                {
                    CurrentLuminaireInstance = new LuminaireFamilyInstance(CurrentElement);
                    CurrentLuminaireSources = new List<FbxLightSource>();
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Rebuilds the instance with the lights gathered since LuminaireBegin, then shares the
        /// symbol by type: for two fixtures of one type, the second receives the first one's cached
        /// symbol object.
        /// </summary>
        bool LuminaireEnd()
        {
            if (CurrentLuminaireInstance == null)
            {
                return false;
            }

            LuminaireFamilyInstance updatedInstance = new LuminaireFamilyInstance(CurrentLuminaireInstance.Instance, CurrentLuminaireSources);
            LuminaireFamilySymbol cachedSymbol = null;

            if (SymbolsCache.TryGetValue(updatedInstance.Instance.Symbol.UniqueId, out cachedSymbol))
            {
                updatedInstance.Symbol = cachedSymbol;
            }
            else
            {
                SymbolsCache[updatedInstance.Instance.Symbol.UniqueId] = updatedInstance.Symbol;
            }

            CurrentLuminaireInstance = updatedInstance;
            LuminaireInstances.Add(CurrentLuminaireInstance);
            return true;
        }

        /// <summary>
        /// Buffering happens only for luminaires; other elements write faces directly in
        /// OnFaceBegin.
        /// </summary>
        void ElementSurfacesBegin()
        {
            if (CurrentLuminaireInstance == null)
            {
                CurrentElementSurfaces = null;
                return;
            }
            CurrentElementSurfaces = new List<ISurfaceGeometry>();
        }

        /// <summary>
        /// Buffered luminaire groups are written without the daylight type argument that directly
        /// written faces receive.
        /// </summary>
        void ElementSurfacesEnd()
        {
            if (CurrentElementSurfaces != null)
            {
                foreach (ISurfaceGeometry geom in CurrentElementSurfaces)
                {
                    Export.WriteSurfaceGroup(geom.Surfaces);
                }
            }
        }

        /// <summary>
        /// Nested instances compose transforms the same way links do, and OnInstanceEnd pops the
        /// entry.
        /// </summary>
        RenderNodeAction OnInstanceBegin(InstanceNode node)
        {
            TransformsStack.Push(TransformsStack.Peek().Multiply(node.GetTransform()));
            CurrentTransform = TransformsStack.Peek().ToTransform3();
            return RenderNodeAction.Proceed;
        }
        RenderNodeAction IExportContext.OnInstanceBegin(InstanceNode node) => OnInstanceBegin(node);

        void OnInstanceEnd(InstanceNode node)
        {
            TransformsStack.Pop();
            CurrentTransform = TransformsStack.Peek().ToTransform3();
        }
        void IExportContext.OnInstanceEnd(InstanceNode node) => OnInstanceEnd(node);

        /// <summary>
        /// Builds surfaces using a material resolved against the current document's title. It moves
        /// them into host coordinates unless the transform is identity, then buffers them for a
        /// luminaire or writes them at once with their daylight type. It returns Skip once the face
        /// has been converted here.
        /// </summary>
        RenderNodeAction OnFaceBegin(FaceNode node)
        {
            Face face = node.GetFace();
            ISurfaceGeometry geom = GeometryParser.CreateSurfacesFromFace(face, face.SurfaceMaterialId(DocumentsStack.Peek().Title));
            if (geom != null)
            {
                if (!CurrentTransform.IsIdentity)
                    geom = geom.Transform(CurrentTransform);

                if (CurrentElementSurfaces == null)
                {
                    Export.WriteSurfaceGroup(geom.Surfaces, GetSurfaceDaylightType(face));
                }
                else
                {
                    CurrentElementSurfaces.Add(geom);
                }
                ElementSurfaceCount += geom.Surfaces.Count();
            }
            return RenderNodeAction.Skip;
        }
        RenderNodeAction IExportContext.OnFaceBegin(FaceNode node) => OnFaceBegin(node);

        void OnFaceEnd(FaceNode node)
        {
        }
        void IExportContext.OnFaceEnd(FaceNode node) => OnFaceEnd(node);

        void OnMaterial(MaterialNode node)
        {
            CurrentMaterialId = node.MaterialId;
        }
        void IExportContext.OnMaterial(MaterialNode node) => OnMaterial(node);

        /// <summary>
        /// Meshes always take the view's daylight function and do not get the exterior-face check
        /// applied to faces.
        /// </summary>
        void OnPolymesh(PolymeshTopology node)
        {
            Export.ParseMesh(node, CurrentView.DaylightFunction, DocumentsStack.Peek().Title, CurrentMaterialId, CurrentTransform);
        }
        void IExportContext.OnPolymesh(PolymeshTopology node) => OnPolymesh(node);

        /// <summary>
        /// RPC content is handed to the export object as part of the current element.
        /// </summary>
        void OnRPC(RPCNode node)
        {
            Export.ParseInitializedExportElement(CurrentElement, null);
        }
        void IExportContext.OnRPC(RPCNode node) => OnRPC(node);

        /// <summary>
        /// Lights outside a luminaire element are ignored because the list is null.
        /// </summary>
        void OnLight(LightNode node)
        {
            FbxLightSource lightSource = node.FbxLightSource();
            if (CurrentLuminaireSources != null)
                CurrentLuminaireSources.Add(lightSource);
        }
        void IExportContext.OnLight(LightNode node) => OnLight(node);

        /// <summary>
        /// The walk is never cancelled from this side.
        /// </summary>
        bool IsCanceled()
        {
            return false;
        }
        bool IExportContext.IsCanceled() => IsCanceled();

        /// <summary>
        /// A face equal to any exterior face of the current element is Exterior; every other face
        /// takes the view's daylight function.
        /// </summary>
        Valrefen.Core.SurfaceDaylightType GetSurfaceDaylightType(Face face)
        {
            if (CurrentElementExteriorFaces != null && CurrentElementExteriorFaces.Any(x => FaceEqualityEvaluator.FacesEqual(face, x) == FaceEqualityEvaluator.FaceEquality.Equal))
            {
                return Valrefen.Core.SurfaceDaylightType.Exterior;
            }
            return CurrentView.DaylightFunction;
        }

        /// <summary>
        /// Only host objects that IsTransitionElement accepts yield exterior faces; all others give
        /// null.
        /// </summary>
        IEnumerable<Face> GetExteriorFaces(Element element)
        {
            if (element is HostObject)
            {
                if (IsTransitionElement((HostObject)element))
                {
                    return ((HostObject)element).GetExteriorFaces();
                }
            }
            return null;
        }

        /// <summary>
        /// Roofs always count; floors, walls and face walls count when IsExterior holds; any other
        /// element does not.
        /// </summary>
        bool IsTransitionElement(Element element)
        {
            if (element is Floor)
            {
                return ((Floor)element).IsExterior();
            }
            else if (element is Wall)
            {
                return ((Wall)element).IsExterior();
            }
            else if (element is FaceWall)
            {
                return ((FaceWall)element).IsExterior();
            }
            else if (element is RoofBase)
            {
                return true;
            }
            return false;
        }
    }
}
