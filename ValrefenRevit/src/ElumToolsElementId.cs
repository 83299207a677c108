using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Runtime.Serialization;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

/// <summary>
/// This model class represents an Element (usually a window), but omits any geometric and material information.
/// It is used for objects found in the loaded/generated ElumTools XML file.
/// This class could be filled out more, but is limited to what we need for the
/// EPlus export.
/// </summary>
[SupportedOSPlatform("windows")]
[DataContract(Namespace = "")]
public class ElumToolsElementId : IEquatable<ElumToolsElementId>
{
    /// <summary>
    /// This parameterless constructor is for the data contract serializer. Deserialized instances
    /// have no Element or Name, since only the DataMember fields are restored.
    /// </summary>
    private ElumToolsElementId()
    {
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="ElumToolsElementId"/> class from a Revit element and its owning link document.
    /// </summary>
    /// <param name="element">A valid revit element.</param>
    /// <param name="link">The link document that owns the <paramref name="element"/>.</param>
    public ElumToolsElementId(Autodesk.Revit.DB.Element element, LinkedDocumentInfo link)
    {
        this.Element = element;
        Name = element.FullName();

        // LinkElementUniqueId stays null for host elements, and IsLinked, Equals and GetHashCode
        // all depend on that.
        UniqueId = element.UniqueId;

        ElementId = element.Id;
        LongElementId = element.Id;

        if (link != null)
        {
            // This dereferences link.LinkElement, so a non-null link must have a LinkElement.
            this.LinkElementUniqueId = link.LinkElement.UniqueId;
        }
    }
    /// <summary>
    /// Initializes a new instance of the <see cref="ElumToolsElementId"/> class from a Revit element but has no view into its underlying link document.
    /// </summary>
    /// <param name="element">A valid revit element.</param>
    public ElumToolsElementId(Autodesk.Revit.DB.Element element) : this(element, null) { }

    /// <summary>
    /// Initializes a new instance of the <see cref="ElumToolsElementId"/> class from a Revit element id.
    /// </summary>
    /// <param name="elementId">A valid revit element id.</param>
    public ElumToolsElementId(Autodesk.Revit.DB.ElementId elementId)
    {
        // Only the ids are set; UniqueId, Name and the link id stay null, and Equals then skips
        // the UniqueId check for this object as the other side.
        ElementId = elementId;
        LongElementId = elementId;
    }

    /// <summary>
    /// A <see cref="Autodesk.Revit.DB.Category"/> used as a backup in order to create a RevitMappingSet.
    /// </summary>
    /// <param name="category">The Revit category, eg. wall, door, floor, etc.</param>
    public ElumToolsElementId(Autodesk.Revit.DB.Category category)
    {
        Name = category.ElumToolsCategoryName();
        ElementId = category.Id;
        LongElementId = category.Id;
        // This builds a made-up UniqueId, for example category id -2000011 with name "Walls" gives
        // "-2000011|Walls".
        UniqueId = $"{ElementId.Value}|{Name}";
    }

    /// <summary>
    /// The Revit <see cref="Autodesk.Revit.DB.Element"/> element.
    /// </summary>
    public Autodesk.Revit.DB.Element Element { get; set; }

    /// <summary>
    /// The Revit <see cref="Autodesk.Revit.DB.Element"/> element's type name.
    /// </summary>
    public string Name { get; set; }

    /// <summary>
    /// The id is kept as an int for serialization alongside LongElementId. ToString uses only this
    /// int; the ElementId getter, Equals and GetHashCode prefer the long id when it is set.
    /// </summary>
    [DataMember(Name = "ElementId")]
    private int _ElementId;

    private long ResolvedId()
    {
        return this._LongElementId != 0 ? this._LongElementId : this._ElementId;
    }
    /// <summary>
    /// The element's expected ID, which is type casted as an int in this class.
    /// </summary>
    public ElementId ElementId
    {
        get { return new ElementId(ResolvedId()); }
        // The cast is unchecked by default, so an id beyond the int range wraps to a different
        // number rather than throwing, and the empty catch swallows any other failure.
        set
        {
            try
            {
                this._ElementId = (int)value.Value;
            }
            catch (Exception)
            { }
        }
    }

    [DataMember(Name = "LongElementId")]
    private long _LongElementId;
    /// <summary>
    /// The element's ID stored as a <see cref="Autodesk.Revit.DB.Element"/> element id.
    /// </summary>
    public ElementId LongElementId
    {
        get
        {
            return new ElementId(_LongElementId);
        }
        set
        {
            _LongElementId = value.Value;
        }
    }

    /// <summary>
    /// The element's current unique id as described by Revit.<br/>
    /// See <see href="https://www.revitapidocs.com/2022/286ee17e-a47b-00e4-647d-e8f825d8ac70.htm">this page</see> for further details.
    /// </summary>
    [DataMember]
    public string UniqueId { get; set; }

    /// <summary>
    /// The unique id of the Revit <see cref="Autodesk.Revit.DB.Element"/> element of the link document containing this element.
    /// </summary>
    [DataMember]
    public string LinkElementUniqueId { get; set; }

    /// <summary>
    /// Does this element belong to a linked document?
    /// </summary>
    public bool IsLinked
    {
        get { return !string.IsNullOrEmpty(this.LinkElementUniqueId); }
    }

    /// <summary>
    /// Equality needs the same id and the same link id, with null counting as empty. UniqueId
    /// is compared only when the other side has one, so A.Equals(B) can differ from B.Equals(A).
    /// </summary>
    public bool Equals(ElumToolsElementId other)
    {
        if (other is null)
        {
            return false;
        }

        if (this.ResolvedId() != other.ResolvedId())
        {
            return false;
        }

        if (other.UniqueId != null)
        {
            // Safely compare UniqueIds, handling potential null values
            string thisUniqueId = this.UniqueId ?? "";
            string otherUniqueId = other.UniqueId ?? "";
            
            if (thisUniqueId != otherUniqueId)
            {
                return false;
            }
        }

        // If both this and other objects are linked / not linked
        // Or this LinkElementUniqueId IS equal to the other one.
        if ((this.LinkElementUniqueId ?? "") != (other.LinkElementUniqueId ?? ""))
        {
            return false;
        }
        return true;
    }

    public override bool Equals(object other)
    {
        ElumToolsElementId e = other as ElumToolsElementId;
        if (e == null)
        {
            return false;
        }

        return Equals(e);
    }

    /// <summary>
    /// This uses only the id and the link id, both of which Equals always compares, so equal
    /// objects hash alike.
    /// </summary>
    public override int GetHashCode()
    {
        if (this.IsLinked)
        {
            return ResolvedId().GetHashCode() ^ this.LinkElementUniqueId.GetHashCode();
        }
        return ResolvedId().GetHashCode();
    }

    public override string ToString()
    {
        string idString;
        if (this.IsLinked)
        {
            idString = $"{this._ElementId.ToString()}-{this.LinkElementUniqueId}";
        }
        else
        {
            idString = this._ElementId.ToString();
        }
        if (string.IsNullOrEmpty(this.Name))
        {
            return idString;
        }
        return $"[{idString}] {this.Name}";
    }
}
