/*
 * Holds a named region with a lower and an upper offset, swapping reversed offsets and widening
 * equal ones to a fixed default range.
 */
using Valrefen.Core;
using System;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

public class ExtrusionDefinition
{
    private static readonly double DefaultOffset = Math.Pow(10, 4);

    public ExtrusionDefinition(string name, Region3 region) : this(name, region, 0, 0) { }
    public ExtrusionDefinition(string name, Region3 region, double lowerOffset, double upperOffset)
    {
        this.Name = name;
        this.Region = region;
        // Equal offsets, including the 0 and 0 of the two-argument constructor, become -10000 and
        // 10000, so CalculateHeight gives 20000; reversed ones are swapped, so (5, 2) becomes
        // lower 2 and upper 5 with a height of 3.
        if (upperOffset == lowerOffset)
        {
            LowerOffset = -DefaultOffset;
            UpperOffset = DefaultOffset;
        }
        else if (upperOffset < lowerOffset)
        {
            LowerOffset = upperOffset;
            UpperOffset = lowerOffset;
        }
        else
        {
            LowerOffset = lowerOffset;
            UpperOffset = upperOffset;
        }
        
    }

    public string Name { get; private set; }
    public Region3 Region { get; private set; }
    public double LowerOffset { get; private set; }
    public double UpperOffset { get; private set; }

    public double CalculateHeight()
    {
        return UpperOffset - LowerOffset;
    }
}
