using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using MeshTriangle = Autodesk.Revit.DB.MeshTriangle;

namespace Valrefen.Revit
{
    /// <summary>
    /// Describes what a family instance is placed on. HostLinkInstance is set only when the host
    /// was searched in a linked model; then HostElement and HostFace are in link coordinates.
    /// </summary>
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class FamilyInstanceHostInfo
	{
		#region Constructors

		/// <summary>
		/// Creates an empty Instance
		/// </summary>
		private FamilyInstanceHostInfo()
		{

		}

		/// <summary>
		/// Creates an Instance for a Family Instance which is not hosted
		/// </summary>
		/// <param name="instance"></param>
		private FamilyInstanceHostInfo(FamilyInstance instance)
		{
			Instance = instance;
		}

		/// <summary>
		/// Creates an Instance for a Family Instance which is hosted without a face
		/// </summary>
		/// <param name="instance"></param>
		/// <param name="hostElement"></param>
		private FamilyInstanceHostInfo(FamilyInstance instance, Element hostElement)
		{
			Instance = instance;
			HostElement = hostElement;
		}

		/// <summary>
		/// Creates an Instance for a Family Instance which is hosted on a face
		/// </summary>
		/// <param name="instance"></param>
		/// <param name="hostElement"></param>
		/// <param name="hostFace"></param>
		private FamilyInstanceHostInfo(FamilyInstance instance, Element hostElement, Face hostFace)
		{
			Instance = instance;
			HostElement = hostElement;
			HostFace = hostFace;
		}

		/// <summary>
		/// Creates an Instance for a Family Instance which is hosted on a face in a linked model
		/// </summary>
		/// <param name="instance"></param>
		/// <param name="hostLinkInstance"></param>
		/// <param name="hostElement"></param>
		/// <param name="hostFace"></param>
		private FamilyInstanceHostInfo(FamilyInstance instance, RevitLinkInstance hostLinkInstance, Element hostElement, Face hostFace)
		{
			Instance = instance;
			HostLinkInstance = hostLinkInstance;
			HostElement = hostElement;
			HostFace = hostFace;
		}

		#endregion

		#region Properties

		public FamilyInstance Instance { get; set; }
		public Face HostFace { get; set; }
		public Element HostElement { get; set; }
		public RevitLinkInstance HostLinkInstance { get; set; }

		/// <summary>
		/// Gets the hosting behavior of the Instance
		/// </summary>
		public FamilyHostingBehavior HostingBehavior
		{
			get
			{
				// A face without a host element is still reported as None, so the face test comes
				// second.
				if (HostElement == null)
					return FamilyHostingBehavior.None;
				if (HostFace is null)
				{
					if (HostElement == null)
						return FamilyHostingBehavior.None;
					if (HostElement is RoofBase)
						return FamilyHostingBehavior.Roof;
					if (HostElement is Ceiling)
						return FamilyHostingBehavior.Ceiling;
					if (HostElement is Floor)
						return FamilyHostingBehavior.Floor;
					if (HostElement is Wall)
						return FamilyHostingBehavior.Wall;
					if (HostElement is WallSweep)
						return FamilyHostingBehavior.Wall;
					if (HostElement is FaceWall)
						return FamilyHostingBehavior.Wall;
					if (HostElement is CurtainSystemBase)
						return FamilyHostingBehavior.Wall;
					return FamilyHostingBehavior.None;
				}
				else
				{
					return FamilyHostingBehavior.Face;
				}
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Creates an Instance from a Family Instance
		/// </summary>
		/// <param name="instance"></param>
		/// <returns></returns>
		public static FamilyInstanceHostInfo Create(FamilyInstance instance)
		{
			try
			{
				// Any failure below, including a face reference that cannot be resolved, falls
				// back to an unhosted result instead of throwing.
				if (instance.Host == null)
				{
					return new FamilyInstanceHostInfo(instance);
				}
				else if (instance.Host is RevitLinkInstance)
				{
					FamilyInstanceHostInfo hostInfo = CreateLinkedHostInfo(instance);
					if (hostInfo == null)
						return new FamilyInstanceHostInfo(instance);
					return hostInfo;
				}
				else if (instance.HostFace == null)
				{
					return new FamilyInstanceHostInfo(instance, instance.Host);
				}
				else if (instance.Host.GetGeometryObjectFromReference(instance.HostFace) is not Face face)
				{
					return new FamilyInstanceHostInfo(instance);
				}
				else
				{
					return new FamilyInstanceHostInfo(instance, instance.Host, face);
				}
			}
			catch (Exception)
			{
				return new FamilyInstanceHostInfo(instance);
			}
		}

		private static FamilyInstanceHostInfo CreateLinkedHostInfo(FamilyInstance instance)
		{
			// Found elements and faces are not read from the link's Host directly; they are
			// searched by position in the linked document.
			if (instance.Host is not RevitLinkInstance linkInstance)
				return null;
			FamilyInstanceHostInfo hostInfo = new FamilyInstanceHostInfo();

			Document linkDoc = instance.Document.GetLinkedDocument(linkInstance);
			if (linkDoc == null)
			{
				// The instance's own location is used untransformed here, since the search runs in
				// the host document's coordinates.
				linkDoc = instance.Document; // because link might not be loaded, return same document instead so calculation can go on
				
				// Assumes a point-based instance; a curve-based one throws on this cast, and
				// Create turns that into an unhosted result.
				XYZ point = ((LocationPoint)instance.Location).Point;
				XYZ basisZ = instance.GetTransform().BasisZ;
				var item = linkDoc.FindGeometry(point, basisZ, true);
				hostInfo.HostElement = item.element;
				// Throws if the found geometry object is not a Face; Create then returns an
				// unhosted result.
				hostInfo.HostFace = (Face)item.randomGeometryObject;
			}
			else
			{
				// Point and facing are moved into link coordinates, so the search matches geometry
				// stored there. The normal goes through OfVector so the link's translation is not
				// applied to a direction.
				Transform tInverse = linkInstance.GetTransform().Inverse;
				XYZ point = tInverse.OfPoint(((LocationPoint)instance.Location).Point);
				XYZ normal = tInverse.OfVector(instance.GetTransform().BasisZ);
				var item = linkDoc.FindGeometry(point, normal, true);
				hostInfo.HostElement = item.element;
				hostInfo.HostFace = (Face)item.randomGeometryObject;
			}

			if (hostInfo != null)
			{
				hostInfo.Instance = instance;
				if (linkDoc != instance.Document)
					hostInfo.HostLinkInstance = linkInstance;
			}

			return hostInfo;
		}

		/// <summary>
		/// Tries to get the planar geometry of the host surface of the family instance.
		/// The model is located in the hosting space.
		/// </summary>
		/// <param name="modifiedHostSolid"></param>
		/// <returns></returns>
		public Region3 GetPlanarGeometry(Solid modifiedHostSolid = null)
		{
			// Non-planar or missing faces give null; callers must use the triangulated path for
			// those.
			if (HostFace is not PlanarFace face)
				return null;
			Region3 region = GeometryParser.CreateRegionFromPlanarFace(face, face.SurfaceMaterialId(Instance.Document.Title));
			return ParseRegionGeometry(region, modifiedHostSolid);
		}

		/// <summary>
		/// Tries to get the triangulated version of the host surface of the family instance.
		/// The model is located in the hosting space.
		/// </summary>
		/// <param name="modifiedHostSolid"></param>
		/// <returns></returns>
		public IEnumerable<Region3> GetTriangulatedGeometry(Solid modifiedHostSolid = null)
		{
			double lod = ApplicationData.Settings.Calculation.AdvancedGeometry.TriangulationLevelOfDetail;
			if (HostFace is null)
				return Enumerable.Empty<Region3>();

			// Because the Triangulate method throws an exception on invalid LOD
			// we need to check for that and call accordingly
			Mesh mesh;
			// Outside 0 to 1 the default triangulation is used instead of failing.
			if (lod < 0.0 || lod > 1.0)
				mesh = HostFace.Triangulate();
			else
				mesh = HostFace.Triangulate(lod);

			List<Region3> regions = new List<Region3>();
			for (int i = 0; i <= mesh.NumTriangles - 1; i++)
			{
				MeshTriangle triangle = mesh.get_Triangle(i);
				Vector3 a = triangle.get_Vertex(0).ToVector3();
				Vector3 b = triangle.get_Vertex(1).ToVector3();
				Vector3 c = triangle.get_Vertex(2).ToVector3();
				Surface3 surface = new Surface3(new Vector3[] { a, b, c });
				Region3 region = new Region3("", surface);
				regions.Add(region);
			}

			// Deferred: each region is transformed and intersected only when enumerated, and again
			// on every enumeration.
			return regions.Select(x => ParseRegionGeometry(x, modifiedHostSolid));
		}

		public Region3 ParseRegionGeometry(Region3 region, Solid modifiedHostSolid)
		{
			// Order matters: a family-instance host's transform is applied first, then the link
			// transform, then clipping, so the region moves from host-local space to project space
			// before the solid cut.
			if (HostElement is FamilyInstance hostInstance)
			{
				region = region.Transform(hostInstance.GetTransform().ToTransform3());
			}

			if (HostLinkInstance is not null) // Presume family instance is hosted in link
			{
				region = region.Transform(HostLinkInstance.GetTransform().ToTransform3());
			}

			// The solid must already be in the same space as the transformed region.
			if (modifiedHostSolid is not null) // Get final geometry: intersection between window region and divided host solid (separated for windows within the same host)
			{
				region = GeometryParser.IntersectSolidWithFace(Instance.Document.Title, modifiedHostSolid, region);
			}
			return region;
		}

        #endregion
    }
}
