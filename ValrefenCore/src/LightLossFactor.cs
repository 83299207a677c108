/*
 * Holds one light loss factor: a type, a name, an abbreviation and a numeric value. It is
 * serialized through DataContract, with the DataMember attributes on the private fields, so the
 * serializer reads and writes the fields directly while the public surface stays read-only.
 */
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core;

[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class LightLossFactor
{
    [DataMember(Name = "Type")]
    private LightLossFactorType _Type;
    [DataMember(Name = "Name")]
    private string _Name;
    [DataMember(Name = "Abbreviation")]
    private string _Abbreviation;
    [DataMember(Name = "Value")]
    private double _Value;

    private LightLossFactor()
    {
        // Needed for Serialization
    }

    /// <summary>
    /// Leaving out the value creates a factor of 1.0.
    /// </summary>
    public LightLossFactor(LightLossFactorType type, string name, string abbreviation) : this(type, name, abbreviation, 1.0)
    {
    }

    public LightLossFactor(LightLossFactorType type, string name, string abbreviation, double value)
    {
        _Type = type;
        _Name = name;
        _Abbreviation = abbreviation;
        _Value = value;
    }

    public LightLossFactorType Type => _Type;
    public string Name => _Name;
    public string Abbreviation => _Abbreviation;
    public double Value => _Value;

    /// <summary>
    /// A change produces a new instance and leaves the original untouched, which keeps the class
    /// immutable.
    /// </summary>
    public LightLossFactor WithValue(double value) => new(Type, Name, Abbreviation, value);

    /// <summary>
    /// Prints the type followed by the value, formatted by ToNumericString in fixed-decimal mode
    /// with precision 3.
    /// </summary>
    public override string ToString() => $"{Type} {Value.ToNumericString(DisplayPrecisionMode.FixedDecimals, 3)}";
}
