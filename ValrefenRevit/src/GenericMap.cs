/*
 * Base for the material and category maps: a string-keyed dictionary of MaterialMapInfo rows,
 * created on first access, plus the document the map belongs to, which is not serialized and must
 * be set after loading.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Runtime.Serialization;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
[DataContract(Namespace = "")]
public abstract class GenericMap : IMaterialMap
{
    public abstract string Name { get; }
    [DataMember] protected Dictionary<string, MaterialMapInfo> _Map;

    public Dictionary<string, MaterialMapInfo> Map
    {
        get
        {
            // Deserialization can leave _Map null, so the getter creates it on demand.
            return _Map ?? (_Map = new Dictionary<string, MaterialMapInfo>());
        }
    }

    public virtual bool DocumentMaterialsAreEditable
    {
        get => !Document.IsLinked;
        set => throw new NotSupportedException();
    }

    private bool _Export;
    private bool _Import;

    public bool Export
    {
        get => _Export;
        set => _Export = value;
    }

    public bool Import
    {
        get => _Import;
        set => _Import = value;
    }

    [DataMember]
    protected List<MaterialMapInfo> Materials
    {
        get => Map.Values.ToList();
        // Rebuilds the dictionary keyed by MaterialName; duplicate names make ToDictionary throw
        // ArgumentException.
        set => _Map = value.ToDictionary(x => x.MaterialName);
    }

    /// <summary>
    /// Document to which the material map relates.  One map per document.
    /// </summary>
    internal Document Document;
}
