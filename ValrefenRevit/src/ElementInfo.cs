/*
 * Wraps a Revit element, optionally with the link info and link instance it came through, and
 * derives on first request its link transform, a LinkElementId, solids, low-resolution surfaces
 * and a delimited id string. Every lazy getter except Solids keeps a value only once it is
 * non-null or non-empty, so a failed build is retried on the next access; Solids caches an empty
 * list instead. Solids are built through LinkTransform, and UniqueLinkId through LinkElementId.
 * Failures are logged and returned as null or empty rather than thrown. Equality and hashing use
 * only the element's UniqueId.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    /// <summary>
    /// A wrapper class for handling logic related to owning and extracting data from an <see cref="Autodesk.Revit.DB.Element"/>.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class ElementInfo : IEquatable<ElementInfo>
    {
        /// <summary>
        /// Initializes a new element info from the <see cref="Autodesk.Revit.DB.Element"/>.
        /// </summary>
        /// <param name="element">A Revit <see cref="Autodesk.Revit.DB.Element"/>.</param>
        public ElementInfo(Autodesk.Revit.DB.Element element)
        {
            // Only the element is set and Link and LinkInstance stay null, so the element is
            // handled as a host element: LinkTransform returns null and LinkElementId is built
            // from the element id alone.
            this._Element = element;
        }
        /// <summary>
        /// Initializes a new element info from the <see cref="Autodesk.Revit.DB.Element"/>.
        /// </summary>
        /// <param name="element">A Revit <see cref="Autodesk.Revit.DB.Element"/>.</param>
        public ElementInfo(Autodesk.Revit.DB.Element element, LinkedDocumentInfo link, Autodesk.Revit.DB.Instance linkInstance)
        {
            // With a link instance, LinkElementId pairs the instance id with the element id;
            // LinkTransform is computed only when both link and linkInstance are non-null.
            this._Element = element;

            this._Link = link;
            this._LinkInstance = linkInstance;
        }

        private Element _Element;
        /// <summary>
        /// The Revit <see cref="Autodesk.Revit.DB.Element"/> element.
        /// </summary>
        public Autodesk.Revit.DB.Element Element => _Element;

        /// <summary>
        /// The Revit <see cref="Autodesk.Revit.DB.Document"/> document.
        /// </summary>
        public Autodesk.Revit.DB.Document HostDocument { get; private set; }

        private LinkedDocumentInfo _Link;
        /// <summary>
        /// The <see cref="LinkedDocumentInfo"/> of the link that owns the element.
        /// </summary>
        public LinkedDocumentInfo Link => this._Link;

        private Instance _LinkInstance;
        /// <summary>
        /// The Revit <see cref="Autodesk.Revit.DB.Instance"/> link instance.
        /// </summary>
        public Autodesk.Revit.DB.Instance LinkInstance => _LinkInstance;

        /// <summary>
        /// Stays null for host elements, so every access of LinkTransform checks the link state
        /// again.
        /// </summary>
        private Transform _LinkTransform;
        /// <summary>
        /// The <see cref="Autodesk.Revit.DB.Transform"/> transform of the <see cref="Autodesk.Revit.DB.Instance"/> link instance.
        /// </summary>
        public Autodesk.Revit.DB.Transform LinkTransform
        {
            get
            {
                // The transform is fetched only when both Link and LinkInstance are present; an
                // exception is logged and leaves the field null, so the next access tries again.
                if (_LinkTransform is null && Link != null && LinkInstance != null)
                {
                    try
                    {
                        _LinkTransform = LinkInstance.GetTransform();
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"ElementInfo.LinkTransform: Failed to get transform from LinkInstance for element {Element?.Id}");
                        "ElementInfo.LinkTransform: Returning null due to exception".Log();
                    }
                }

                if (_LinkTransform is null)
                {
                    // Only a half-set link state (one of Link or LinkInstance) or a failed
                    // GetTransform is logged; with neither set, null is the normal host-element
                    // result and is returned without logging.
                    if (Link != null || LinkInstance != null)
                    {
                        $"ElementInfo.LinkTransform: Returning null for element {Element?.Id} - Link or LinkInstance state may be inconsistent".Log();
                    }
                }

                return _LinkTransform;
            }
        }

        private LinkElementId _LinkElementId;
        /// <summary>
        /// The Revit <see cref="Autodesk.Revit.DB.LinkElementId"/> link element ID object of the element's <see cref="Autodesk.Revit.DB.ElementId"/> element ID and, for linked elements, the ID of the link instance.
        /// </summary>
        public Autodesk.Revit.DB.LinkElementId LinkElementId
        {
            get
            {
                // Cached once built; a null Element or an exception from the constructor returns
                // null without caching, so later accesses retry.
                if (_LinkElementId is null)
                {
                    if (Element == null)
                    {
                        "ElementInfo.LinkElementId: Element is null, returning null".Log();
                        return null;
                    }

                    try
                    {
                        // A host element gets the single-id form, while a linked element pairs the
                        // link instance id with its id inside the linked document; UniqueLinkId
                        // tells the two forms apart by HostElementId.
                        if (LinkInstance == null)
                            _LinkElementId = new Autodesk.Revit.DB.LinkElementId(Element.Id);
                        else
                            _LinkElementId = new Autodesk.Revit.DB.LinkElementId(LinkInstance.Id, Element.Id);
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"ElementInfo.LinkElementId: Failed to create LinkElementId for element {Element?.Id}");
                        "ElementInfo.LinkElementId: Returning null due to exception".Log();
                        return null;
                    }
                }
                return _LinkElementId;
            }
        }

        private List<Autodesk.Revit.DB.Solid> _Solids;
        /// <summary>
        /// The element's <see cref="Autodesk.Revit.DB.Solid"/> collection.
        /// </summary>
        public List<Autodesk.Revit.DB.Solid> Solids
        {
            get
            {
                // A null Element returns a new, uncached empty list on each access; otherwise the
                // result is cached even when it is the empty fallback, so a failed extraction is
                // not retried and callers never receive null.
                if (_Solids is null)
                {
                    if (Element == null)
                    {
                        "ElementInfo.Solids: Element is null, returning empty list".Log();
                        return new List<Solid>();
                    }

                    try
                    {
                        // LinkTransform is null for host elements and for links whose transform
                        // could not be read, and is passed on unchanged.
                        _Solids = GeometryParser.GetSolidsFromElement(Element, LinkTransform);
                        if (_Solids == null)
                        {
                            $"ElementInfo.Solids: GeometryParser returned null for element {Element.Id}, using empty list".Log();
                            _Solids = new List<Solid>();
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"ElementInfo.Solids: Failed to get solids for element {Element?.Id}");
                        "ElementInfo.Solids: Returning empty list due to exception".Log();
                        _Solids = new List<Solid>();
                    }
                }
                return _Solids;
            }
        }

        private SurfaceGeometry3 _LowResolutionSurfaces;
        /// <summary>
        /// The element's low resolution <see cref="Valrefen.Core.SurfaceGeometry3"/> surfaces.
        /// </summary>
        public SurfaceGeometry3 LowResolutionSurfaces
        {
            get
            {
                if (_LowResolutionSurfaces is null)
                {
                    if (Element == null)
                    {
                        "ElementInfo.LowResolutionSurfaces: Element is null, returning null".Log();
                        return null;
                    }

                    try
                    {
                        // This getter reads GetTotalTransform straight from LinkInstance instead
                        // of using LinkTransform, so it needs only LinkInstance, not Link; if
                        // reading the transform fails, the error is logged and the surfaces are
                        // still built with a null transform.
                        Transform linkedTransform = null;
                        if (LinkInstance != null)
                        {
                            try
                            {
                                linkedTransform = LinkInstance.GetTotalTransform();
                            }
                            catch (Exception ex)
                            {
                                ex.Log($"ElementInfo.LowResolutionSurfaces: Failed to get transform from LinkInstance for element {Element.Id}");
                            }
                        }

                        _LowResolutionSurfaces = GeometryParser.CreateSurfacesFromElement(Element, linkedTransform);
                        // A null result is logged but not cached, so the parser runs again on the
                        // next access.
                        if (_LowResolutionSurfaces == null)
                        {
                            $"ElementInfo.LowResolutionSurfaces: GeometryParser returned null for element {Element.Id}".Log();
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"ElementInfo.LowResolutionSurfaces: Failed to create surfaces for element {Element?.Id}");
                        "ElementInfo.LowResolutionSurfaces: Returning null due to exception".Log();
                    }
                }
                return _LowResolutionSurfaces;
            }
        }

        /// <summary>
        /// Represents the string used to separate the link instance from the linked element id.
        /// </summary>
        public const string IdDelimiter = "|";
        private string _UniqueLinkId;
        /// <summary>
        /// A unique string that can be used reconstruct the element's link element info; combines the LinkInstanceId, and the LinkedElementId (or the HostElementId, if it exists).
        /// For more details, see this page: <see href="https://www.revitapidocs.com/2022/974f391b-b5e3-3e6c-2e2b-c20310e53315.htm"/>.
        /// </summary>
        public string UniqueLinkId
        {
            get
            {
                // An empty result from a null LinkElementId or an exception is returned without
                // being stored, so the id is rebuilt on the next access.
                if (Valrefen.Core.StringExtensions.IsNullOrEmpty(_UniqueLinkId))
                {
                    if (LinkElementId == null)
                    {
                        $"ElementInfo.UniqueLinkId: LinkElementId is null for element {Element?.Id}, returning empty string".Log();
                        return string.Empty;
                    }

                    try
                    {
                        // A host LinkElementId has an invalid LinkInstanceId and a valid
                        // HostElementId, giving for example "-1|123"; a linked one has an invalid
                        // HostElementId, so instance 456 and linked element 789 give "456|789".
                        if (LinkElementId.HostElementId != Autodesk.Revit.DB.ElementId.InvalidElementId)
                        {
                            _UniqueLinkId = LinkElementId.LinkInstanceId + IdDelimiter + LinkElementId.HostElementId;
                        }
                        else
                        {
                            _UniqueLinkId = LinkElementId.LinkInstanceId + IdDelimiter + LinkElementId.LinkedElementId;
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"ElementInfo.UniqueLinkId: Failed to create unique ID for element {Element?.Id}");
                        "ElementInfo.UniqueLinkId: Returning empty string due to exception".Log();
                        return string.Empty;
                    }
                }
                return _UniqueLinkId;
            }
        }

        /// <summary>
        /// Parses the <see cref="ElementInfo.UniqueLinkId"/> string back into an <see cref="Autodesk.Revit.DB.LinkElementId"/> link element id object.
        /// </summary>
        /// <param name="uniqueId">A unique string used to reconstruct the <see cref="Autodesk.Revit.DB.LinkElementId"/> link element id object.</param>
        /// <returns>An instance of the Revit <see cref="Autodesk.Revit.DB.LinkElementId"/> object if created without exception; otherwise, null.</returns>
        public static Autodesk.Revit.DB.LinkElementId ParseElementId(string uniqueId)
        {
            // Null or empty input, and input without the delimiter, return null before any
            // parsing.
            if (string.IsNullOrEmpty(uniqueId))
            {
                "ElementInfo.ParseElementId: uniqueId is null or empty, returning null".Log();
                return null;
            }
            
            if (!uniqueId.Contains(IdDelimiter))
            {
                $"ElementInfo.ParseElementId: uniqueId '{uniqueId}' does not contain delimiter, returning null".Log();
                return null;
            }

            try
            {
                // Splits at the first delimiter and converts each side with Convert.ToInt64; an
                // empty or non-numeric side, or a second delimiter in the right part, throws and
                // ends in the logged null return.
                Autodesk.Revit.DB.ElementId linkOwnerId = new ElementId(Convert.ToInt64(uniqueId.Substring(0, uniqueId.IndexOf(IdDelimiter))));
                Autodesk.Revit.DB.ElementId linkedElemenId = new ElementId(Convert.ToInt64(uniqueId.Substring(uniqueId.IndexOf(IdDelimiter) + 1)));

                // "-1|123" has the invalid id on the left and gives the host form for element 123,
                // while "456|789" gives the linked form for instance 456 and element 789, matching
                // what UniqueLinkId produces.
                if (linkOwnerId == Autodesk.Revit.DB.ElementId.InvalidElementId)
                    return new Autodesk.Revit.DB.LinkElementId(linkedElemenId);
                else
                    return new Autodesk.Revit.DB.LinkElementId(linkOwnerId, linkedElemenId);
            }
            catch (Exception ex)
            {
                ex.Log($"ElementInfo.ParseElementId: Failed to parse uniqueId '{uniqueId}'");
                "ElementInfo.ParseElementId: Returning null due to exception".Log();
                return null;
            }
        }

        public bool Equals(ElementInfo other)
        {
            if (other == null)
            {
                return false;
            }

            // Two wrappers that both have no element count as equal; a null element against a
            // non-null one is unequal.
            if (Element == null && other.Element == null)
            {
                return true;
            }

            if (Element == null || other.Element == null)
            {
                "ElementInfo.Equals: One of the elements is null, returning false".Log();
                return false;
            }

            // Only the element UniqueId is compared, so Link and LinkInstance are ignored: the
            // same linked element reached through two link instances gives equal wrappers.
            try
            {
                // Safely compare UniqueIds, handling potential null values
                string thisUniqueId = Element.UniqueId ?? "";
                string otherUniqueId = other.Element.UniqueId ?? "";
                
                return thisUniqueId == otherUniqueId;
            }
            catch (Exception ex)
            {
                ex.Log($"ElementInfo.Equals: Failed to compare elements");
                "ElementInfo.Equals: Returning false due to exception".Log();
                return false;
            }
        }

        public override bool Equals(object other)
        {
            // Any object that is not an ElementInfo, including null, is unequal; otherwise the
            // typed Equals decides.
            ElementInfo e = other as ElementInfo;
            if (e is null)
            {
                return false;
            }
            return Equals(e);
        }

        public override int GetHashCode()
        {
            // Hashes the same UniqueId that Equals compares; a null element, a null UniqueId or an
            // exception gives 0.
            if (Element == null)
            {
                "ElementInfo.GetHashCode: Element is null, returning 0".Log();
                return 0;
            }

            try
            {
                if (Element.UniqueId == null)
                {
                    "ElementInfo.GetHashCode: Element.UniqueId is null, returning 0".Log();
                    return 0;
                }

                return Element.UniqueId.GetHashCode();
            }
            catch (Exception ex)
            {
                ex.Log($"ElementInfo.GetHashCode: Failed to get hash code for element {Element?.Id}");
                "ElementInfo.GetHashCode: Returning 0 due to exception".Log();
                return 0;
            }
        }

        public override string ToString()
        {
            if (Element == null)
            {
                "ElementInfo.ToString: Element is null, returning 'ElementInfo (null element)'".Log();
                return "ElementInfo (null element)";
            }

            try
            {
                return Element.FullName();
            }
            catch (Exception ex)
            {
                ex.Log($"ElementInfo.ToString: Failed to get full name for element {Element?.Id}");
                "ElementInfo.ToString: Returning fallback string due to exception".Log();
                // If FullName throws, the fallback shows the element id value, or -1 when the id
                // is missing.
                return $"ElementInfo (Element ID: {Element?.Id?.Value ?? -1})";
            }
        }
    }
}
