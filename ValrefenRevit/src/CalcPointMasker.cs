/*
 * Filters a series of calculation points, dropping each point whose ray hits a mask element or a
 * mask category in a 3D view, or that lies inside a filled-region mask boundary. MaskSeries builds
 * up to two reference intersectors, then calls Mask for each position. Mask casts forward, then
 * backward, and can retry once from a raised height. Category hits record the hit element's
 * UniqueId in a static set that is cleared at the start of every MaskSeries call, so it only
 * reflects the most recent call.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;
using Valrefen.Core;
using CalcPoints = Valrefen.Core.CalcPoints;
using Autodesk.Revit.DB.Mechanical;
using System.Collections.Immutable;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public class CalcPointMasker
    {
        #region Methods

        /// <summary>
        /// Holds UniqueIds of elements hit through the category intersector only; for hits inside a
        /// linked model it stores the linked element's UniqueId.
        /// </summary>
        public static HashSet<string> MaskCateorgyElementIds;

        public static CalcPoints.Series MaskSeries(CalcPoints.Series series, Vector3 direction, View3D view, CalcPoints.SimpleOptions options)
        {
            MaskCateorgyElementIds = new HashSet<string>();

            // The static set has already been cleared at this point, so an early return still
            // leaves it empty.
            if (options.MaskIds.IsNullOrEmptyValrefen())
            {
                return series; //nothing to do
            }

            var maskElements = view.Document.GetElements(options.GetMaskElementIds().EmptyIfNullValrefen()).WhereNotNullValrefen();
            List<ElementId> maskCategories = options.GetMaskCategoryIds().Select(s => new ElementId(long.Parse(s))).ToList();

            // An intersector is null when it has nothing to target; Mask treats a null intersector
            // as "not masked".
            ReferenceIntersector maskIntersector = maskElements.IsNullOrEmptyValrefen() ? null : new ReferenceIntersector(maskElements.Select(x => x.Id).ToList(), FindReferenceTarget.All, view);
            ReferenceIntersector maskCategoryIntersector = maskCategories.IsNullOrEmptyValrefen() ? null : new ReferenceIntersector(new ElementMulticategoryFilter(maskCategories), FindReferenceTarget.All, view);

            var index = 0;

            List<Vector3> positions = [];
            List<Vector3> directions = [];

            _ = maskElements.SelectMany(e => GeometryParser.GetSolidsFromElement(e, null));

            // Only FilledRegion elements among the mask ids contribute boundaries, and these are
            // merged into a single region for the 2D containment test below.
            var regions = RevitExtensions.GetElements(view.Document, options.MaskIds.EmptyIfNullValrefen())
                .Where(x => x is FilledRegion).Cast<FilledRegion>().Select(y => Valrefen.Revit.RevitExtensions.GetBoundary(y));

            Region3? regionShape = null;

            if (regions.IsNullOrEmptyValrefen() == false)
            {
                regionShape = Region3.Merge(regions, false);
            }

            var adjustedHeight = 0d;
            var groupedMaxZOffet = 0d;

            // Raised retry heights apply only to straight up or down rays. For example, a top
            // bounding-box Z of 12 gives adjustedHeight 13 and groupedMaxZOffet 50, while 80 gives
            // 81 for both. If no element has a bounding box, the nullable Max is null and the
            // height falls back to 0.
            if (direction == Vector3.UnitZ || direction == Vector3.UnitZ.Reverse())
            {
                if (maskElements.IsNullOrEmptyValrefen() == false)
                {
                    adjustedHeight = (maskElements.EmptyIfNullValrefen().Select(e => e.get_BoundingBox(null)).Select(x => x?.Max.Z).Max() + 1) ?? 0;
                }

                groupedMaxZOffet = Math.Max(adjustedHeight, 50);
            }

            foreach (var position in series.Positions)
            {
                // A null direction makes each point use its own series direction, reversed.
                var adjustedDirection = direction ?? series.Directions(index).Reverse();

                var maskOrigin = Mask(position, adjustedDirection, maskIntersector, view.Document, adjustedHeight, options.MaskSearchDistance);
                // Because of the short-circuit, the category test and its tracking run only when
                // the element test did not mask the point.
                var maskElement = !maskOrigin && Mask(position, adjustedDirection, maskCategoryIntersector, view.Document, groupedMaxZOffet, options.MaskSearchDistance, true);

                var keepPosition = !maskOrigin && !maskElement;
                // Points on the region edge count as inside, and openings are taken into account.
                // With no region, this is false.
                var withinRegionBoundary = regionShape?.Contains2D(position, onEdgeIsInside: true, evaluateOpenings: true) == true;
              
                if (keepPosition && withinRegionBoundary == false)
                {
                    positions.Add(position);
                    // Per-point directions are copied only when the series has more than one, so
                    // they stay aligned with the kept positions.
                    if (series.Directions().Count() > 1)
                        directions.Add(series.Directions(index));
                }

                index++;
            }

            // With no per-point directions collected, the series keeps its existing directions.
            if (directions.Count > 0)
            {
                return series.WithPositions(positions.ToImmutableArray()).WithDirections(directions.ToImmutableArray());
            }
            
            return series.WithPositions(positions.ToImmutableArray());
        }

        private static bool Mask(Vector3 position, Vector3 direction, ReferenceIntersector intersector,
            Document hostDocument, double adjustedHeight, double maximumProximity, bool trackIntersections = false)
        {
            if (intersector == null)
                return false;

            var nearest = intersector.FindNearest(position.ToXYZ(), direction.ToXYZ());

            if (nearest == null)
            {
                nearest = intersector.FindNearest(position.ToXYZ(), direction.Reverse().ToXYZ());

                if (nearest == null)
                {
                    // The retry starts from Z = adjustedHeight, passes height 0 so it cannot
                    // recurse again, and passes proximity -1 so any hit counts.
                    return adjustedHeight == 0 ? false : Mask(position.WithZ(adjustedHeight), direction, intersector, hostDocument, 0, -1, trackIntersections);
                }
            }

            // A non-positive maximumProximity means there is no distance limit.
            if (nearest.Proximity < maximumProximity || maximumProximity <= 0)
            {
                if (trackIntersections)
                {
                    var elementGuid = GetReferenceElementGuid(nearest.GetReference(), hostDocument);
                    if (!MaskCateorgyElementIds.Contains(elementGuid))
                    {
                        MaskCateorgyElementIds.Add(elementGuid);
                    }
                }
                return true;
            }

            return false;
        }

        private static string GetReferenceElementGuid(Reference reference, Document hostDocument)
        {
            // For a linked reference, ElementId is the link instance and LinkedElementId
            // identifies the element inside the linked document.
            if (reference.LinkedElementId != ElementId.InvalidElementId)
            {
                var linkInstance = (RevitLinkInstance)hostDocument.GetElement(reference.ElementId);
                var linkDocument = RevitExtensions.GetLinkedDocument(hostDocument, linkInstance);
                return linkDocument.GetElement(reference.LinkedElementId).UniqueId;
            }
            
            return hostDocument.GetElement(reference.ElementId).UniqueId;
        }

        #endregion
    }
}
