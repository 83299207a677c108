/*
 * Describes one light source of a luminaire family instance: the constructor stores the instance
 * and source index, then Initialize reads that source once and fills the name, validity,
 * distribution and shape properties. The key properties join family, type and source keys with
 * newlines, so records can be grouped or matched by those strings.
 */
using Autodesk.Revit.DB.Lighting;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class FbxInstanceLightSourceRecord
{
    public FbxInstanceLightSourceRecord(LuminaireFamilyInstance instance, int sourceIndex)
    {
        Instance = instance;
        SourceIndex = sourceIndex;
        Initialize();
    }

    void Initialize()
    {
        Source = Instance.FbxSources[SourceIndex];
        FamilyName = Instance.Instance.Symbol.Family.Name;
        SymbolName = Instance.Instance.Symbol.Name;
        ContainsValidPhotometricLightSource = false;

        // Valid only when the distribution is a photometric web and both the file name and the
        // file data are non-empty; a web with a name but no data still shows its name below but
        // stays invalid.
        if (Source.Distribution is LightDistributionStyle.PhotometricWeb &&
            !string.IsNullOrEmpty(Source.PhotometricFileName) && !string.IsNullOrEmpty(Source.PhotometricFileData))
        {
            ContainsValidPhotometricLightSource = true;
        }

        if (Source.Distribution is LightDistributionStyle.PhotometricWeb && !string.IsNullOrEmpty(Source.PhotometricFileName)) 
        {
            LightSourceDistribution = Source.PhotometricFileName;
        }
        else if (Source.Distribution is LightDistributionStyle.PhotometricWeb)
        {
            LightSourceDistribution = "Photometric Web";
        }
        else 
        {
            LightSourceDistribution = Source.Distribution.ToString();
        }

        LightSourceShape = Source.LightObjectAreaType.ToString();
    }

    public LuminaireFamilyInstance Instance { get; set; }
    public int SourceIndex { get; set; }
    public FbxLightSource Source { get; set; }
    public string FamilyName { get; set; }
    public string SymbolName { get; set; }
    public bool ContainsValidPhotometricLightSource { get; set; } = false;
    public string LightSourceDistribution { get; set; }
    public string LightSourceShape { get; set; }
    string _SourcesKey;
    /// <summary>
    /// Built on first read and then cached, so later changes to the instance's sources are not
    /// reflected. Keys are sorted first, so source keys 2, 0, 1 give 0, 1 and 2 on separate lines
    /// whatever their stored order.
    /// </summary>
    public string SourcesKey
    {
        get
        {
            if (_SourcesKey == null)
            {
                _SourcesKey = string.Join(Environment.NewLine, Instance.FbxSources.OrderBy(a => a.Key).Select(b => b.Key));
            }
            return _SourcesKey;
        }
    }
    /// <summary>
    /// Records from instances of the same family and type with the same set of source keys get the
    /// same value here.
    /// </summary>
    public string GroupKey
    {
        get
        {
            return string.Join(Environment.NewLine, FamilyName, SymbolName, SourcesKey);
        }
    }
    public string Key
    {
        get
        {
            // Adds the source index in front of the shared sources key, so index 1 with keys 0, 1,
            // 2 gives 1, 0, 1, 2 on separate lines.
            return string.Join(Environment.NewLine, SourceIndex, SourcesKey);
        }
    }

    public IReadOnlyList<LuminaireFamilyInstance> Instances { get { return new List<LuminaireFamilyInstance>() { Instance }; } }
}
