namespace Valrefen.Core;

public enum CriterionMode
{
    None = -3,
    MinimumExclusive = -2,
    MinimumInclusive = -1,
    Target = 0,
    MaximumInclusive = 1,
    MaximumExclusive = 2
}

public enum CriterionOperator
{
    None,
    And,
    Or
}

/// <summary>
/// Values run -1, 0, 1: below, at and above the target.
/// </summary>
public enum CriterionResult
{
    TooLow = -1,
    Equal = 0,
    TooHigh = 1
}
