using System;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Statistics = Valrefen.Core.CalcPoints.Statistics;

namespace Valrefen.Revit;

/// <summary>
/// Instance of a CalcPoints result that is connected to a CalcPoints definition.
/// </summary>
[SupportedOSPlatform("windows")]
public class CalcPointsResultsInstance
{
    /// <summary>
    /// These backing fields cache values read lazily from the family instance; setters refresh the
    /// cache and write back to the element.
    /// </summary>
    private CalcPointsDefinitionInstance? _Definition;
    private ResultGroup? _CalcPointsResults;
    private StatisticsOptions? _StatisticsOptions;
    private Statistics? _Statistics;

    /// <summary>
    /// Create a new <see cref="CalcPointsResultsInstance"/>
    /// </summary>
    /// <param name="instance">The Revit element.</param>
    private CalcPointsResultsInstance(FamilyInstance instance)
    {
        Instance = instance;
    }

    /// <summary>
    /// Check if an element is consider a family of calcuation points.
    /// </summary>
    /// <param name="element">The Revit element.</param>
    /// <returns>True if the element can be converted to a class that represents a result.</returns>
    public static bool IsInstance(Element element)
    {
        if (element == null)
            return false;

        if (element is not FamilyInstance instance)
            return false;

        // Matching is by family name only, so any family with a listed result name counts as a
        // result instance.
        if (!CalcPointsFamilyInfo.ResultFamilyNames.Contains(instance.Symbol.FamilyName))
            return false;

        return true;
    }

    /// <summary>
    /// Create a new instance of a instance of a calc point result.
    /// </summary>
    /// <param name="element">The Revit element.</param>
    /// <returns>An instance of a calculation point result if is valid else null.</returns>
    public static CalcPointsResultsInstance? Create(Element element)
    {
        if (IsInstance(element))
        {
            return new CalcPointsResultsInstance((FamilyInstance)element);
        }

        return null;
    }

    /// <summary>
    /// The native Revit family instance.
    /// </summary>
    public FamilyInstance Instance { get; private set; }

    /// <summary>
    /// The definition of the calculation point result, taken from the super component of the instance.
    /// </summary>
    public CalcPointsDefinitionInstance Definition
    {
        get
        {
            if(_Definition == null)
            {
                // Creating a definition from the super component can give null, for example for an
                // unnested instance; the ! only silences the warning.
                _Definition = CalcPointsDefinitionInstance.Create(Instance.SuperComponent);
            }
            return _Definition!;
        }
    }

    /// <summary>
    /// Calculation point results data.
    /// </summary>
    public ResultGroup CalcPointsResults
    {
        get
        {
            if (_CalcPointsResults == null) _CalcPointsResults = Instance.CalcPointsResultsGroup;
            return _CalcPointsResults;
        }
        set
        {
            _CalcPointsResults = value;
            // Clearing the cached statistics forces them to be recomputed from the new results on
            // the next read.
            _Statistics = null;
            // This writes to the element, so the setter must run inside an open transaction.
            Instance.CalcPointsResultsGroup = _CalcPointsResults;
            UpdateStatisticParameters();
        }
    }

    /// <summary>
    /// Statistics options
    /// </summary>
    public StatisticsOptions StatisticsOptions
    {
        get
        {
            if (_StatisticsOptions == null) _StatisticsOptions = Instance.CalcPointsStatisticsOptions;
            return _StatisticsOptions;
        }
        set
        {
            _StatisticsOptions = value;
            // Changing options invalidates the cached statistics in the same way as changing
            // results.
            _Statistics = null;
            Instance.CalcPointsStatisticsOptions = _StatisticsOptions;
            UpdateStatisticParameters();
        }
    }

    /// <summary>
    /// Statistics combined from the results and their definitions with the options applied.
    /// </summary>
    public Statistics Statistics
    {
        get
        {
            if (_Statistics == null)
            {
                // Reading statistics loads the definition, results and options, and throws if the
                // definition or results are missing.
                var series = Definition!.CalcPointsSeries.FindSeries(CalcPointsResults!.Results!);
                _Statistics = new Statistics(CalcPointsResults.Results!, series, StatisticsOptions);
            }
            return _Statistics;
        }
    }

    private void UpdateStatisticParameters()
    {
    }

    /// <summary>
    /// Update statistics options from parameters
    /// </summary>
    public void UpdateStatisticsOptionsFromParameters()
    {
    }
}
