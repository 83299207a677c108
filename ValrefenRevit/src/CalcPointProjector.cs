/*
 * Projects calculation points onto model surfaces in a Revit document by casting a ray from each
 * point and turning the hits into new point series. The public ProjectPoints walks each series.
 * The private overload transforms positions, picks a ray direction and narrows the target ids.
 * ProjectOntoSurfaces then casts one ray per point through a ReferenceIntersector, filters the
 * hits by element rules, masks and distance, and splits them by hit order and by face. Static
 * fields carry state between calls: the progress counter and form span the whole group,
 * MeshTesters is rebuilt per series, and HitElementIds is overwritten per series and read right
 * after by ProjectPoints.
 */
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Revit.My.Resources;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Autodesk.Revit.DB;
using System;
using System.Runtime.ConstrainedExecution;
using Autodesk.Revit.DB.Mechanical;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Collections.Immutable;
using Autodesk.Revit.DB.Electrical;

namespace Valrefen.Revit
{
    /// <summary>
    /// All state is held in static fields shared by every call, so the progress and hit data of one
    /// projection run live in the class itself.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class CalcPointProjector
    {
        /// <summary>
        /// Times the run from its start; the progress form is only shown once this passes 2000 ms,
        /// and the watch is then cleared.
        /// </summary>
        private static Stopwatch StopWatch;

        private static ElumToolsProgressForm ProgressForm;

        /// <summary>
        /// Maps a point counter value to the percentage to display, built by
        /// IntitialzieProgressCounters.
        /// </summary>
        private static Dictionary<int, int> UpdateCounts;

        /// <summary>
        /// Counts projected points across all series of one group, so percentages refer to the
        /// group's total point count.
        /// </summary>
        private static int ProgressCounter;

        /// <summary>
        /// Unique ids of elements hit by the last projected series; each call of
        /// ProjectOntoSurfaces replaces the list.
        /// </summary>
        public static List<string> HitElementIds;

        /// <summary>
        /// Keyed by element unique id; cleared at the start of each series' projection and filled
        /// lazily in GetValidIntersection for hits that carry a mesh.
        /// </summary>
        public static Dictionary<string, LineSurfaceIntersector> MeshTesters;

        /// <summary>
        /// Returns the projected series, or null if the user cancels the progress form; hitElements
        /// receives the elements hit across all series.
        /// </summary>
        public static SeriesGroup ProjectPoints(CalcPointsDefinitionInstance instance, SeriesGroup calcPointsSeries, bool showProgress, ref IEnumerable<ElementInfo> hitElements)
        {
            // The ref output is reset first so a cancelled run leaves it empty rather than holding
            // stale elements.
            hitElements = new List<ElementInfo>();
            List<Series> source = new List<Series>();
            if (showProgress)
                IntitialzieProgressCounters(calcPointsSeries.CalcPointsCount);
            foreach (Series series in calcPointsSeries.Series)
            {
                IEnumerable<Series> enumerable = ProjectPoints(instance, series, showProgress);
                // A null result means the progress form was cancelled, so the whole group is
                // abandoned.
                if (enumerable is null)
                    return null;
                source.AddRange(enumerable);
                // HitElementIds must be read here, before the next series overwrites it; ids that
                // fail to parse are dropped and duplicates removed.
                IEnumerable<LinkElementId> elementIds = HitElementIds.Select(x => ElementInfo.ParseElementId(x)).WhereNotNullValrefen().Distinct();
                hitElements = hitElements.EmptyIfNullValrefen().Concat(instance.Instance.Document.GetElementsFromIds(elementIds));
            }
            // The form only exists if the run lasted longer than 2 seconds and was not cancelled.
            if (ProgressForm is object)
            {
                ProgressCounter = 0;
                ProgressForm.Close();
                ProgressForm.Dispose();
                ProgressForm = null;
            }
            return new SeriesGroup(source);
        }

		private static IEnumerable<Series> ProjectPoints(CalcPointsDefinitionInstance instance, Series series, bool showProgress)
        {
			// The definition is cast to ProjectedDefinition; any other type makes the cast throw
			// InvalidCastException.
			ProjectedOptions options = ((ProjectedDefinition)instance.CalcPointsDefinition).Options;
			// The options transform is applied before any lift below, so the lift works on
			// transformed positions.
			series = series.WithPositions(series.Positions.Transform(options.Transform).ToImmutableArray());
			// When every region faces straight up, the points are lifted above the mask elements
			// so rays cast downward start above them.
			if (instance.CalcPointsSimpleDefinition.Geometry.Regions.All(r => r.UnitNormal == Vector3.UnitZ))
			{
				Options options2 = new Options();
				options2.DetailLevel = (ViewDetailLevel)ApplicationData.Settings.Calculation.AdvancedGeometry.GeometryDetailLevel;
				options2.ComputeReferences = true;
				Options geomOptions = options2;
				// Mask elements without a bounding box are skipped, since the lift reads their box
				// top.
				IEnumerable<Element> source2 = instance.Instance.Document.GetElements(options.MaskIds.EmptyIfNullValrefen()).WhereNotNullValrefen().Where(e => e.get_BoundingBox(null) != null);
				if (!(source2?.IsNullOrEmptyValrefen() ?? true))
				{
					// Example: if the highest mask box top is at Z = 10 and the lowest point is at
					// Z = 3, the series is shifted up by 7.
					double num = source2.MaxBy((Element e) => e.get_BoundingBox(null).Max.Z).get_BoundingBox(null).Max.Z;
					double num2 = series.Positions.MinBy((Vector3 x) => x.Z).Z;
					if (num2 < num)
					{
						Transform3 transform = Transform3.CreateTranslation(new Vector3(0.0, 0.0, num - num2));
						series = series.WithPositions(series.Positions.Transform(transform).ToImmutableArray());
					}
				}
			}
			// The ray direction is the reversed normal of the region whose id matches the series
			// geometry id, with null ids treated as empty strings; with no regions or no match it
			// stays null and per-point directions are used instead.
			Vector3 vector = (!instance.CalcPointsSimpleDefinition.Geometry.Regions.IsNullOrEmptyValrefen()) ? instance.CalcPointsSimpleDefinition.Geometry.Regions.Where((Region3 r) => (r.Id ?? "") == (series.GeometryId ?? "")).FirstOrDefault()?.UnitNormal.Reverse() : null;
			// When the geometry element is not a FilledRegion, or is not found, the target ids are
			// replaced by the series' own geometry id.
			if (!(instance.Instance.Document.GetElement(series.GeometryId) is FilledRegion))
			{
				ProjectedOptions projectedOptions = options;
				IEnumerable<string> first = new string[1] { series.GeometryId };
				options = projectedOptions.WithTargetIds(first.ToHashSet());
			}
			// Rays are cast in the working 3D view, which is created if it does not exist yet.
			return ProjectOntoSurfaces(series, vector, instance.Instance.Document.FindOrCreateWorkingView3d(ElumToolsWorkingView.WorkingView), options, instance.CalcPointsSimpleDefinition.Options.RegionOptions, showProgress);
		}

        private static IEnumerable<Series> ProjectOntoSurfaces(
            Series series,
            Vector3 direction,
            View3D view,
            ProjectedOptions projectedOptions,
            RegionOptions regionOptions,
            bool showProgress)
        {
            // The four id sets are normalised so null option lists become empty sets.
            HashSet<string> hashSetTargetElementIds = projectedOptions.GetTargetElementIds().EmptyIfNullValrefen().ToHashSet<string>();
            HashSet<string> hashSetTargetCategoryIds = projectedOptions.GetTargetCategoryIds().EmptyIfNullValrefen().ToHashSet<string>();
            HashSet<string> hashSetMaskElementIds = projectedOptions.GetMaskElementIds().EmptyIfNullValrefen().ToHashSet<string>();
            HashSet<string> hashSetMaskCategoryIds = projectedOptions.GetMaskCategoryIds().EmptyIfNullValrefen().ToHashSet<string>();
            // Fresh mesh cache per series, filled by GetValidIntersection.
            MeshTesters = new Dictionary<string, LineSurfaceIntersector>();
            IEnumerable<ElementId> source = view.Document.GetElements(hashSetTargetElementIds).WhereNotNullValrefen().Select(x => x.Id);
            IEnumerable<ElementId> elementIds = view.Document.GetElements(hashSetMaskElementIds).WhereNotNullValrefen().Select(x => x.Id);
            ReferenceIntersector referenceIntersector;
            // The intersector is limited to target and mask elements only when explicit target
            // elements exist and no category filters are set; otherwise it considers everything in
            // the view.
            if (source.Count<ElementId>() > 0 && hashSetTargetCategoryIds.IsNullOrEmptyValrefen<string>() && hashSetMaskCategoryIds.IsNullOrEmptyValrefen<string>())
                referenceIntersector = new ReferenceIntersector(source.Concat<ElementId>(elementIds).ToList<ElementId>(), FindReferenceTarget.All, view);
            else
                referenceIntersector = new ReferenceIntersector(view);
            List<RevitIntersectionInfo> source1 = new List<RevitIntersectionInfo>();
            int pointIndex = 0;
            foreach (Vector3 position in series.Positions)
            {
                // UpdateProgress returns false on cancel, and null then propagates up to
                // ProjectPoints.
                if (showProgress && !UpdateProgress(ProgressCounter))
                    return null;

                // Per-point directions are indexed by the point's position in this series.
                Vector3 direction1 = direction ?? series.Directions(pointIndex).Reverse();
                // The last argument marks a normal as required when meter aiming is AtPoint, which
                // makes hits without a face or mesh invalid unless the element is a wall.
                RevitProjectionDefinition definiton = new RevitProjectionDefinition(position, direction1, projectedOptions, view, referenceIntersector, regionOptions.MeterAiming.Mode == MeterAimingMode.AtPoint || regionOptions.MeterAiming.Mode == MeterAimingMode.AtPoint);
                // Each point contributes zero or more hits, each tagged with its BinNumber in ray
                // order.
                source1.AddValrefen<RevitIntersectionInfo>(ProjectOntoSurfaces(definiton, regionOptions.PointSpacing.MaximumValue()));
                ++ProgressCounter;
                ++pointIndex;
            }

            // Mask FilledRegions are merged into one boundary and hits inside it, tested in 2D,
            // are removed.
            IEnumerable<Region3> mask = view.Document.GetElements(projectedOptions.MaskIds.EmptyIfNullValrefen<string>()).Where<Element>(x => x is FilledRegion).Cast<FilledRegion>().Select<FilledRegion, Region3>(y => y.GetBoundary());
            if (!mask.IsNullOrEmptyValrefen<Region3>())
            {
                Region3 mask1 = Region3.Merge(mask, false);
                source1 = source1.Where<RevitIntersectionInfo>(x => !mask1.Contains2D(x.Position, true, true)).ToList<RevitIntersectionInfo>();
            }
            IEnumerable<IGrouping<int, RevitIntersectionInfo>> source2;
            // Grouping by BinNumber collects every point's first kept hit into one group, every
            // second kept hit into another, and so on; in AtPoint mode hits without a normal are
            // left out.
            if (regionOptions.MeterAiming.Mode == MeterAimingMode.AtPoint || regionOptions.MeterAiming.Mode == MeterAimingMode.AtPoint)
                source2 = source1.Where<RevitIntersectionInfo>(x => x.Position != (object)null && x.Normal != (object)null).GroupBy<RevitIntersectionInfo, int>(x => x.BinNumber);
            else
                source2 = source1.Where<RevitIntersectionInfo>(x => x.Position != (object)null).GroupBy<RevitIntersectionInfo, int>(x => x.BinNumber);
            List<IEnumerable<RevitIntersectionInfo>> revitIntersectionInfoList = new List<IEnumerable<RevitIntersectionInfo>>();
            // Each bin is split further by the face that was hit.
            foreach (IGrouping<int, RevitIntersectionInfo> intersections in source2)
                revitIntersectionInfoList.AddRange(GroupByFace(intersections));
            List<Series> source3 = new List<Series>();
            int num1 = 0;
            foreach (IEnumerable<RevitIntersectionInfo> source4 in revitIntersectionInfoList)
            {
                // Each hit is offset by PointsOffset.Z back along the ray; for a ray of (0,0,-1)
                // and an offset of 0.5 the point is raised by 0.5.
                IEnumerable<Vector3> vector3s = source4.Select<RevitIntersectionInfo, Vector3>(x => x.Position.Transform(Transform3.CreateTranslation((direction ?? x.ProjectionDirection).Reverse() * regionOptions.PointsOffset.Z)));
                if (!vector3s.IsNullOrEmptyValrefen<Vector3>())
                {
                    if (regionOptions.MeterAiming.Mode == MeterAimingMode.AtPoint)
                    {
                        // In AtPoint mode the surface normals become the point directions.
                        IEnumerable<Vector3> list = source4.Select<RevitIntersectionInfo, Vector3>(x => x.Normal);
                        source3.Add(series.WithAiming(MeterAiming.AtPoint).WithPositions(vector3s.ToImmutableArray<Vector3>()).WithDirections(list.ToImmutableArray<Vector3>()).WithId(string.Format("{0}_{1}", series.Id, num1)));
                    }
                    else if (regionOptions.MeterAiming.Mode == MeterAimingMode.AtPoint)
                    {
                        IEnumerable<Vector3> list = source4.Select<RevitIntersectionInfo, Vector3>(x => x.Normal.Reverse());
                        source3.Add(series.WithAiming(MeterAiming.AtPoint).WithPositions(vector3s.ToImmutableArray<Vector3>()).WithDirections(list.ToImmutableArray<Vector3>()).WithId(string.Format("{0}_{1}", series.Id, num1)));
                    }
                    else
                        source3.Add(series.WithPositions(vector3s.ToImmutableArray<Vector3>()).WithId(string.Format("{0}_{1}", series.Id, num1)));
                }
                // The group index rises even for empty groups, so ids such as S_0 and S_2 can
                // appear without S_1 when the faceless group of a bin is empty.
                ++num1;
            }
            // Built from the filtered hits of all bins, after masking, so masked-out hits do not
            // count as hit elements.
            HitElementIds = source2.SelectMany<IGrouping<int, RevitIntersectionInfo>, string>(x => x.Select<RevitIntersectionInfo, string>(y => y.ElementUniqueId)).Distinct<string>().ToList<string>();
            return source3;
        }

        /// <summary>
        /// Example: for 500 points, num is 5, so counters 10, 15 and so on up to 495 map to 2
        /// through 99 percent.
        /// </summary>
        private static void IntitialzieProgressCounters(int total)
        {
            ProgressCounter = 0;
            StopWatch = new Stopwatch();
            StopWatch.Start();
            UpdateCounts = new Dictionary<int, int>();
            var num = total / 100;
            for(int i = 2; i <= 99; i++) 
                UpdateCounts[i * num] = i;
        }

        /// <summary>
        /// Returns false only when the user has cancelled, which also closes the form and resets
        /// the counter.
        /// </summary>
        private static bool UpdateProgress(int counter)
        {
            if(ProgressForm is object && ProgressForm.CancledByUser)
            {
                ProgressCounter = 0;
                ProgressForm.Close();
                ProgressForm = null;
                return false;
            }
            // During the first two seconds nothing is shown, so short runs never open a form.
            if (StopWatch is object && StopWatch.ElapsedMilliseconds <= 2000L)
                return true;
            if (ProgressForm is null && StopWatch is object && StopWatch.ElapsedMilliseconds > 2000L)
            {
                StopWatch.Stop();
                StopWatch = null;
                InitializeAndShowProgressForm();
            }
            // Only counters that are exact milestone keys move the bar; all other counters leave
            // it unchanged.
            if (UpdateCounts.TryGetValue(counter, out var value))
                ProgressForm.SetProgress(value, "Projecting Points...");
            return true;
        }

        private static void InitializeAndShowProgressForm()
        {
            ProgressForm = new ElumToolsProgressForm(true);
            ProgressForm.Icon = System.Drawing.Icon.FromHandle(Images.AboutElumToolsCommand_Large.GetHicon());
            ProgressForm.Text = ApplicationData.ProductNameFullVersion;
            // The form starts at 1 percent; the milestones begin at 2.
            ProgressForm.SetProgress(1, "Projecting Points...");
            ProgressForm.SetMainMessage("Projecting Points...", "", Images.AboutElumToolsCommand_Large);
            ProgressForm.Show();
            ProgressForm.Refresh();
        }

        /// <summary>
        /// Groups hits by hit face, comparing faces with Face.Equals against each existing key in
        /// turn; hits without a face go into one extra list that is always appended last, even when
        /// it is empty.
        /// </summary>
        private static IEnumerable<IEnumerable<RevitIntersectionInfo>> GroupByFace(
          IEnumerable<RevitIntersectionInfo> intersections)
        {
            Dictionary<Autodesk.Revit.DB.Face, List<RevitIntersectionInfo>> dictionary = new Dictionary<Autodesk.Revit.DB.Face, List<RevitIntersectionInfo>>();
            List<RevitIntersectionInfo> revitIntersectionInfoList1 = new List<RevitIntersectionInfo>();
            using (IEnumerator<RevitIntersectionInfo> enumerator = intersections.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    RevitIntersectionInfo current = enumerator.Current;
                    if (current.Face == (object)null)
                    {
                        revitIntersectionInfoList1.Add(current);
                    }
                    else
                    {
                        bool flag = false;
                        foreach (Autodesk.Revit.DB.Face key in dictionary.Keys)
                        {
                            if (key.Equals(current.Face))
                            {
                                dictionary[key].Add(current);
                                flag = true;
                                break;
                            }
                        }
                        if (!flag)
                            dictionary[current.Face] = new RevitIntersectionInfo[1]
                            {
                current
                            }.ToList<RevitIntersectionInfo>();
                    }
                }
            }
            return dictionary.Values.Append<List<RevitIntersectionInfo>>(revitIntersectionInfoList1);
        }

        /// <summary>
        /// Casts one ray from the start point along the direction, including linked models, and
        /// returns the kept hits ordered by distance with BinNumber set to their order.
        /// </summary>
        private static IEnumerable<RevitIntersectionInfo> ProjectOntoSurfaces(
          RevitProjectionDefinition projectionDefiniton,
          double calcPointSpacing)
        {
            projectionDefiniton.Intersector.FindReferencesInRevitLinks = true;
            // Sorting by Proximity puts the nearest hit first, which both branches below rely on.
            List<ReferenceWithContext> list = projectionDefiniton.Intersector.Find(projectionDefiniton.StartPoint.ToXYZ(), projectionDefiniton.Direction.ToXYZ()).OrderBy<ReferenceWithContext, double>(x => x.Proximity).ToList<ReferenceWithContext>();
            List<RevitIntersectionInfo> source1 = new List<RevitIntersectionInfo>();
            if (projectionDefiniton.Options.MultipleIntersectionsEnabled)
            {
                IEnumerable<RevitIntersectionInfo> revitIntersectionInfos = list.Select<ReferenceWithContext, RevitIntersectionInfo>(x => GetValidIntersection(x, projectionDefiniton.View.Document, projectionDefiniton.StartPoint, projectionDefiniton.Direction, projectionDefiniton.Options, projectionDefiniton.NormalRequired)).WhereNotNullValrefen<RevitIntersectionInfo>();
                // Positions of hits on mask elements or mask categories; hits from the first such
                // position onward, including the mask hit itself, are dropped, so a mask stops the
                // ray.
                IEnumerable<int> source2 = revitIntersectionInfos.IndicesWhere<RevitIntersectionInfo>(x => projectionDefiniton.Options.MaskIds.EmptyIfNullValrefen<string>().Contains<string>(x.ElementUniqueId) || projectionDefiniton.Options.MaskIds.EmptyIfNullValrefen<string>().Contains<string>(x.ElementCategoryId));
                if (!source2.IsNullOrEmptyValrefen<int>())
                    revitIntersectionInfos = revitIntersectionInfos.Take<RevitIntersectionInfo>(source2.First<int>());
                // Kept hits must lie at least twice the largest point spacing apart; with a
                // spacing of 0.5, hits at 2.0, 2.4 and 3.5 keep 2.0 and 3.5.
                double num = 2.0 * calcPointSpacing;
                RevitIntersectionInfo revitIntersectionInfo1 = null;
                foreach (RevitIntersectionInfo revitIntersectionInfo2 in revitIntersectionInfos)
                {
                    if (revitIntersectionInfo1 == null)
                    {
                        revitIntersectionInfo1 = revitIntersectionInfo2;
                        source1.Add(revitIntersectionInfo2);
                    }
                    else if (Math.Abs(revitIntersectionInfo2.Proximity - revitIntersectionInfo1.Proximity) >= num)
                    {
                        revitIntersectionInfo1 = revitIntersectionInfo2;
                        source1.Add(revitIntersectionInfo2);
                    }
                }
            }
            else if (!list.IsNullOrEmptyValrefen<ReferenceWithContext>())
            {
                RevitIntersectionInfo validIntersection = null;
                // Without multiple intersections only the nearest valid hit is used.
                foreach (ReferenceWithContext referenceWithContext in list)
                {
                    validIntersection = GetValidIntersection(referenceWithContext, projectionDefiniton.View.Document, projectionDefiniton.StartPoint, projectionDefiniton.Direction, projectionDefiniton.Options, projectionDefiniton.NormalRequired);
                    if (validIntersection != null)
                        break;
                }
                // If that nearest valid hit is a mask element or category, the point gets no hit
                // at all.
                if (validIntersection != null && !projectionDefiniton.Options.MaskIds.EmptyIfNullValrefen<string>().Contains<string>(validIntersection.ElementUniqueId) && !projectionDefiniton.Options.MaskIds.EmptyIfNullValrefen<string>().Contains<string>(validIntersection.ElementCategoryId))
                    source1 = new List<RevitIntersectionInfo>()
          {
            validIntersection
          };
            }
            source1 = source1.WhereNotNullValrefen<RevitIntersectionInfo>().ToList<RevitIntersectionInfo>();
            int binNumber = 0;
            List<RevitIntersectionInfo> revitIntersectionInfoList = new List<RevitIntersectionInfo>();
            // BinNumber records the hit's rank along its ray, which the caller uses to group hits
            // across points.
            foreach (var intInfo in source1) 
            {
                intInfo.BinNumber = binNumber;
                revitIntersectionInfoList.Add(intInfo);
                binNumber++;
            }
            return revitIntersectionInfoList;
        }

        /// <summary>
        /// Rejects hits beyond the maximum projection distance when that limit applies, then checks
        /// the element rules and, in multiple mode, the facing of the surface.
        /// </summary>
        private static RevitIntersectionInfo GetValidIntersection(ReferenceWithContext reference, Document document, Vector3 point, Vector3 direction, ProjectedOptions options, bool normalRequired)
        {
            if (options.ApplyMaximumProjectionDistance && reference.Proximity > options.MaximumProjectionDistance)
                return null;
            RevitIntersectionInfo intersection = new RevitIntersectionInfo(document, reference, point, direction);
            if (IsValidIntersectionElement(intersection, options, normalRequired))
            {
                        // A line-surface intersector is built once per element id for mesh hits
                        // and reused for later hits on the same element within the series.
                        if (intersection.Mesh != null)
                        {
                            if (!MeshTesters.ContainsKey(intersection.ElementUniqueId))
                       MeshTesters[intersection.ElementUniqueId] = new Valrefen.Core.LineSurfaceIntersector(new SurfaceGeometry3[1]
                       {
                      new SurfaceGeometry3(GeometryParser.CreateSurfacesFromMesh(intersection.Mesh, null).Surfaces)
                       }, new LineSurfaceIntersectorOptions());
                }
                if (options.MultipleIntersectionsEnabled)
                    return HasValidSurfaceNormal(intersection) ? intersection : null;
                else
                    return intersection;
            }
            return null;
        }

        /// <summary>
        /// The checks run in order, so exclusions beat targets, targets beat masks, and the first
        /// match decides.
        /// </summary>
        private static bool IsValidIntersectionElement(
          RevitIntersectionInfo intersection,
          ProjectedOptions options,
          bool normalRequired)
        {
            // Calculation point elements themselves are never hit targets.
            if (CalcPointsDefinitionInstance.IsCalcPoints(intersection.Element))
                return false;
            Autodesk.Revit.DB.Element element1 = intersection.Element.Element;
            if ((element1 != null ? element1.Category?.Id.Value : new long?()) == (long)BuiltInCategory.OST_ShaftOpening)
                return false;
            if (normalRequired && intersection.Face == null && intersection.Mesh == null && !(intersection.Element.Element is Autodesk.Revit.DB.Wall))
                return false;
            if (options.ExcludeIds.EmptyIfNullValrefen<string>().Contains<string>(intersection.ElementUniqueId))
                return false;
            if (options.ExcludeIds.EmptyIfNullValrefen<string>().Contains<string>(intersection.ElementCategoryId))
                return false;
            // Target ids match on the link-aware unique id or on the category id.
            if (options.TargetIds.EmptyIfNullValrefen<string>().Contains<string>(intersection.Element.UniqueLinkId))
                return true;
            if (options.TargetIds.EmptyIfNullValrefen<string>().Contains<string>(intersection.ElementCategoryId))
                return true;
            // With both target elements and target categories set, a hit that matched neither
            // above is rejected.
            if (!options.GetTargetElementIds().EmptyIfNullValrefen<string>().IsNullOrEmptyValrefen<string>() && !options.GetTargetCategoryIds().IsNullOrEmptyValrefen<string>())
                return false;
            // Mask hits are accepted so the caller can see them and stop the ray there.
            if (options.MaskIds.EmptyIfNullValrefen<string>().Contains<string>(intersection.ElementUniqueId))
                return true;
            if (options.MaskIds.EmptyIfNullValrefen<string>().Contains<string>(intersection.ElementCategoryId))
                return true;
            // With no targets set, any remaining element is accepted.
            return options.TargetIds.EmptyIfNullValrefen<string>().IsNullOrEmptyValrefen<string>();
        }

        /// <summary>
        /// A surface is valid only when it faces the incoming ray: for a ray of (0,0,-1), an upward
        /// normal (0,0,1) gives a cosine of 1 and passes, while a downward normal gives -1 and
        /// fails.
        /// </summary>
        private static bool HasValidSurfaceNormal(RevitIntersectionInfo intersection)
        {
            if (intersection.Normal == (object)null)
                return false;
            else return Vector3.AngleCosine(intersection.Normal, intersection.ProjectionDirection.Reverse()) > 0.0;
        }
    }
}
