/*
 * Describes one hit of a ray cast against a Revit model, wrapping the hit reference together with
 * the host document and the ray's start point and direction. Position, Normal, the id strings, the
 * referenced geometry and the hit element are each computed on first read and then cached. Element
 * is resolved in the host document, or, when the reference points into a linked model, in that
 * linked document through its link instance. Geometry comes straight from the element when its
 * document title matches the host's; otherwise it is found again in the linked document by mapping
 * the hit point and ray direction through the inverse link transform. Normal is taken from a face,
 * then a mesh, then a wall's orientation.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Linq;
using System.Runtime.Versioning;

using XYZ = Autodesk.Revit.DB.XYZ;

namespace Valrefen.Revit
{
	[SupportedOSPlatform("windows")]
	public class RevitIntersectionInfo : IntersectionInfo
	{
		/// <summary>
		/// Only stores its inputs; no geometry or element lookup happens until a property is read.
		/// </summary>
		public RevitIntersectionInfo(Document hostDocument, ReferenceWithContext referenceWithContext, Vector3 projectionPoint, Vector3 projectionDirection)
		{
			HostDocument = hostDocument;
			ReferenceWithContext = referenceWithContext;
			Reference = referenceWithContext.GetReference();
			ProjectionPoint = projectionPoint;
			ProjectionDirection = projectionDirection;
		}

		public int BinNumber { get; set; }
		private Vector3 _Position;
		private Vector3 _Normal;
		private string _ElementUniqueId;
		private string _ElementCategoryId;
		private GeometryObject _GeometryObject;
		private ElementInfo _Element;

		public Vector3 Position
		{
			get
			{
				if (_Position is null)
				{
					_Position = Reference.GlobalPoint.ToVector3();
				}
				return _Position;
			}
		}
		public Vector3 Normal
		{
			get
			{
				if (_Normal is null)
				{
					_Normal = ComputeNormal();
				}
				return _Normal;
			}
		}
		private Vector3 ComputeNormal()
		{

			// if the reference is the face of an element onto which we can project, use the normal defined by the face
			if (Face is not null)
			{
				// A planar face has one constant normal. A curved face is evaluated at the hit's
				// UV point, and any failure there gives a null normal.
				if (Face is PlanarFace)
				{
					return ((PlanarFace)Face).FaceNormal.ToVector3();
				}
				else
				{
					try
					{
						return Face.ComputeNormal(Reference.UVPoint).ToVector3();
					}
					catch (Exception)
					{
						return null;
					}
				}
			}
			else
			{
				if (Mesh is not null)
				{
					// The ray runs from the projection point through the hit position. The mesh
					// tester is chosen by the element's link-qualified id, and the first polygon
					// of the first surface hit supplies the normal.
					LineSegment3 projectionLine = new LineSegment3(ProjectionPoint, Position);
					var intersection = CalcPointProjector.MeshTesters[this.Element.UniqueLinkId].SurfacesIntersectingLine(projectionLine, LineSegment3.LineMode.Ray).FirstOrDefault();
					if (intersection is null) return null;
					return intersection.Geometry.Polygons.First().UnitNormal;
				}
				else if (Element.Element is Wall)
				{
					Vector3 normal = ((Wall)Element.Element).Orientation.ToVector3();
					// check if we are outside facing or inside facing:
					if (Vector3.AngleCosine(ProjectionDirection, normal) < 0)
					{
						return normal;
					}
					else
					{
						return normal.Reverse();
					}
				}
				else
				{
					return null;
				}
			}
		}
		public double Proximity => ReferenceWithContext.Proximity;
		public string ElementUniqueId
		{
			get
			{
				// An empty stored value is treated like null and computed again.
				if (_ElementUniqueId.IsNullOrEmpty())
				{
					_ElementUniqueId = Element.UniqueLinkId;
				}
				return _ElementUniqueId;
			}
		}
		public string ElementCategoryId
		{
			get
			{
				if (_ElementCategoryId.IsNullOrEmpty())
				{
					// For a category id value of 42 this gives "Category_42".
					_ElementCategoryId = "Category_" + Element.Element.Category.Id.Value.ToString();
				}
				return _ElementCategoryId;
			}
		}
		private Document HostDocument { get; set; }
		private ReferenceWithContext ReferenceWithContext { get; set; }
		private Autodesk.Revit.DB.Reference Reference { get; set; }
		private Vector3 ProjectionPoint { get; set; }
		public Vector3 ProjectionDirection { get; private set; }
		/// <summary>
		/// If the reference is a face, this is the face.
		/// </summary>
		public Autodesk.Revit.DB.Face Face => GeometryObject as Autodesk.Revit.DB.Face;
		/// <summary>
		/// If the referenced object is a mesh, this is the mesh
		/// </summary>
		public Mesh Mesh => GeometryObject as Mesh;
		private GeometryObject GeometryObject
		{
			get
			{
				if (_GeometryObject is null)
				{
					// Documents are compared by title, with a null title counted as empty; equal
					// titles mean the element is read directly from the reference.
					if ((this.Element?.Element?.Document.Title ?? "") == (HostDocument.Title ?? ""))
					{
						_GeometryObject = Element.Element.GetGeometryObjectFromReference(Reference);
					}
					else
					{
						var linkInstance = (RevitLinkInstance)HostDocument.GetElement(Reference.ElementId);
						// The inverse transform maps host coordinates into the linked model's
						// coordinates.
						var t = linkInstance.GetTransform().Inverse;
						XYZ mappedPoint = t.OfPoint(Reference.GlobalPoint);
						// The direction is from the projection point to the hit point, normalized
						// before mapping.
						XYZ mappedDirection = t.OfVector((Reference.GlobalPoint.ToVector3() - ProjectionPoint).Unit().ToXYZ());
						_GeometryObject = Element.Element?.Document.FindGeometry(mappedPoint, mappedDirection, false).Item2;
					}
				}
				return _GeometryObject;
			}
		}
		public ElementInfo Element
		{
			get
			{
				if (_Element is null)
				{
					// A valid linked id means the reference points into a linked model, and
					// ElementId then names the link instance in the host.
					if (Reference.LinkedElementId != ElementId.InvalidElementId)
					{
						RevitLinkInstance revitLinkInstance = (RevitLinkInstance)HostDocument.GetElement(Reference.ElementId);
						Document linkedDocument = HostDocument.GetLinkedDocument(revitLinkInstance);
						Autodesk.Revit.DB.Element e = linkedDocument.GetElement(Reference.LinkedElementId);
						LinkedDocumentInfo linkInfo = new LinkedDocumentInfo(HostDocument, linkedDocument);
						_Element = new ElementInfo(e, linkInfo, revitLinkInstance);
					}
					else
					{
						Autodesk.Revit.DB.Element e = HostDocument.GetElement(Reference.ElementId);
						_Element = new ElementInfo(e);
					}
				}
				return _Element;
			}
		}
	}
}
