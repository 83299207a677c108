/*
 * Collects the material unique ids and categories of a set of Revit elements, and expands boundary
 * elements into the elements they enclose. GetElementMaterialUniqueIds splits the input into
 * boundary and other elements. Boundaries become extrusion definitions, from which a calculation
 * solid is built, and the elements meeting that solid are gathered from the host document and from
 * each link instance. All resulting elements add their material ids and categories to two
 * sequences kept on the instance, so results build up across calls, and GetUserSelectedCategories
 * reflects only calls already made.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class MaterialGetter
    {
        #region Fields and Constructor

        IEnumerable<MaterialMap> DocumentMaterialMaps;
        IEnumerable<MaterialMapInfo> _AggregatedMaterials;
        /// <summary>
        /// Built on first read by flattening every map's values, but what is stored is a deferred
        /// query, so each enumeration walks DocumentMaterialMaps again.
        /// </summary>
        IEnumerable<MaterialMapInfo> AggregatedMaterials
        {
            get
            {
                if (_AggregatedMaterials == null)
                {
                    _AggregatedMaterials = DocumentMaterialMaps.SelectMany(x => x.Map).Select(x => x.Value);
                }
                return _AggregatedMaterials;
            }
        }

        public List<LinkedDocumentInfo> Links { get; private set; }
        IEnumerable<string> SelectedMaterialUniqueIds;
        IEnumerable<Category> SelectedCategories;

        Document Document;
        Phase Phase;
        GeometryParser _Parser;
        GeometryParser Parser
        {
            // Synchronized locks on the instance, so a get and a set of the parser never overlap.
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _Parser;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Parser = value;
            }

        }

        Options GeometryOptions;

        /// <summary>
        /// Read from ApplicationData on every access, while the geometry options keep the detail
        /// level read at construction.
        /// </summary>
        CalculationSettings Settings
        {
            get
            {
                return ApplicationData.Settings.Calculation;
            }
        }
        Dictionary<Document, MaterialMap> _MaterialMap;
        /// <summary>
        /// Built from Document on first access and reused afterwards.
        /// </summary>
        Dictionary<Document, MaterialMap> MaterialMap
        {
            get
            {
                if (_MaterialMap == null)
                {
                    _MaterialMap = Valrefen.Revit.MaterialMap.GetMaterialMaps(Document);
                }

                return _MaterialMap;
            }
        }
        public MaterialGetter(Document doc, Phase phase, List<LinkedDocumentInfo> links, IEnumerable<MaterialMap> materialMaps)
        {
            Document = doc;
            Phase = phase;
            Links = links;
            DocumentMaterialMaps = materialMaps;
            Initialize();
        }

        void Initialize()
        {
            // The integer detail level in the settings is cast directly to ViewDetailLevel.
            GeometryOptions = new Options
            {
                DetailLevel = (ViewDetailLevel)Settings.AdvancedGeometry.GeometryDetailLevel,
                ComputeReferences = true
            };
            // These begin as empty sets but are replaced by Concat and Union sequences, so
            // material ids can repeat; that is why the result is made distinct.
            SelectedMaterialUniqueIds = new HashSet<string>();
            SelectedCategories = new HashSet<Category>();

            Parser = new GeometryParser(GeometryOptions);
        }

        #endregion

        #region Methods
        public IEnumerable<string> GetElementMaterialUniqueIds(IEnumerable<ElementInfo> elements)
        {
            // The input is enumerated several times here, so it must yield the same elements on
            // each pass.
            var boundaries = BoundaryElement.Create(elements.Where(e => BoundaryElement.IsInstance(e)));
            var otherElements = elements.Where(e => !BoundaryElement.IsInstance(e)).ToList();
            ParseBoundaryElements(boundaries);
            AddElementMaterialsToCache(otherElements);
            AddElementCategoriesToCache(otherElements);
            return SelectedMaterialUniqueIds.Distinct();
        }
        public IEnumerable<Category> GetUserSelectedCategories()
        {
            return SelectedCategories;
        }
        void ParseBoundaryElements(IEnumerable<BoundaryElement> boundaries)
        {
            // An empty set of boundaries returns before any solid is built.
            if (boundaries.Count() < 1)
            {
                return;
            }
            IEnumerable<ElementInfo> containedElements = GetContainedElements(boundaries);
            // Null means the solid or its shell could not be built, and then no enclosed elements
            // are added.
            if (containedElements == null)
            {
                return;
            }
            AddElementMaterialsToCache(containedElements);
            AddElementCategoriesToCache(containedElements);
        }
        void AddElementMaterialsToCache(IEnumerable<ElementInfo> elements)
        {
            foreach (var element in elements)
            {
                var matIds = element.Element.GetMaterialUniqueIds();
                // GetMaterialUniqueIds runs now, inside the loop, but each element wraps the
                // sequence in one more Concat layer.
                SelectedMaterialUniqueIds = SelectedMaterialUniqueIds.Concat(matIds);
            }
        }
        void AddElementCategoriesToCache(IEnumerable<ElementInfo> elements)
        {
            var categories = elements.Select(x => x.Element.Category);
            // Union removes repeated categories, but it is evaluated lazily, only when the
            // sequence is read.
            SelectedCategories = SelectedCategories.Union(categories);
        }

        IEnumerable<ElementInfo> GetContainedElements(IEnumerable<BoundaryElement> boundaries)
        {
            var defs = boundaries.Select(b => b.ExtrusionDefinition);
            ExtrusionCalculationSolidCreator creator = new ExtrusionCalculationSolidCreator(
                Document, defs,
                Settings.SpatialElements.BooleanMode.BoundaryBuffer,
                Settings.SpatialElements.BooleanMode.LowerBuffer,
                Settings.SpatialElements.BooleanMode.UpperBuffer,
                null);
            // Both the solid and its outside shell are needed before any search runs.
            if (creator.CalculationSolid != null && creator.OutsideShell != null)
            {
                return ExportBoundaryElements(creator);
            }
            else
            {
                return null;
            }
        }

        IEnumerable<ElementInfo> ExportBoundaryElements(ExtrusionCalculationSolidCreator creator)
        {
            var intersectingElements = creator.GetElementsIntersectingSolid(
                Links, Phase,
                null,
                null,
                null
                ).Select(e => e.Element);

            // Categories listed in either mesh setting are matched by bounding box rather than by
            // exact solid intersection. An element found by both searches appears twice, which the
            // later Distinct on material ids absorbs.
            var rebarCategories = Settings.SpatialElements.BooleanMode.ClipAndReconstructMesh.Concat(
                Settings.SpatialElements.BooleanMode.IncludeEntireMesh).ToList();
            var rebarElements = GetElementsIntersectingBoundingBox(creator, Phase, rebarCategories);

            return intersectingElements.Concat(rebarElements).Select(e => new ElementInfo(e));
        }

        IEnumerable<Element> GetElementsIntersectingBoundingBox(ExtrusionCalculationSolidCreator creator, Phase phase, ICollection<BuiltInCategory> categories)
        {
            List<Element> elements = new List<Element>();
            Solid calculationSolid = creator.CalculationSolid;
            // The host search uses the current phase, while the linked searches below pass null.
            var intersectingElements = Document.GetElementsIntersectingBoundingBox(calculationSolid, phase, categories, null, null);
            foreach (var e in intersectingElements)
            {
                elements.Add(e);
            }


            foreach (LinkedDocumentInfo linkedDocumentInfo in Links)
            {
                // Each link instance is searched separately, so a link placed twice can return the
                // same element twice.
                foreach (Autodesk.Revit.DB.Instance li in linkedDocumentInfo.LinkInstances)
                {
                    // The inverse of the instance transform moves the calculation solid into the
                    // link document's coordinates, so the bounding box test runs in that
                    // document's own space.
                    Core.Transform3 linkInverseTransform3 = li.GetTransform().Inverse.ToTransform3();
                    Solid inverseTransformedCalcSolid = creator.GetTransformedCalculationSolid(linkInverseTransform3);
                    var linkedIntersectingElements = linkedDocumentInfo.LinkDocument.GetElementsIntersectingBoundingBox(
                        inverseTransformedCalcSolid, null,
                        categories,
                        null,
                        null);
                    foreach (var e in linkedIntersectingElements)
                    {
                        elements.Add(e);
                    }
                }
            }
            return elements;
        }
        #endregion
    }
}
