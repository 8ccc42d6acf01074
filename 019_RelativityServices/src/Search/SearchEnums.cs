namespace Relativity.Services.Search
{
    /// <summary>
    /// What a saved search looks through: the whole workspace or the chosen folders.
    /// </summary>
    public enum ScopeType
    {
        EntireCase,
        Folders,
        Subfolders
    }

    /// <summary>
    /// How a criterion joins the one after it.
    /// </summary>
    public enum BooleanOperatorEnum
    {
        None,
        And,
        Or
    }

    public enum CriteriaConditionEnum
    {
        AllOfThese,
        AnyOfThese,
        Is,
        IsLessThan,
        IsLessThanOrEqualTo,
        IsGreaterThan,
        IsGreaterThanOrEqualTo,
        IsLike,
        Contains,
        StartsWith,
        EndsWith,
        IsSet
    }

    public enum CriteriaDateConditionEnum
    {
        Is,
        IsBefore,
        IsBeforeOrOn,
        IsAfter,
        IsAfterOrOn,
        Between,
        In,
        IsSet
    }

    /// <summary>
    /// A month of a date condition; NotSet when the condition names none.
    /// </summary>
    public enum Month
    {
        NotSet,
        January,
        February,
        March,
        April,
        May,
        June,
        July,
        August,
        September,
        October,
        November,
        December
    }
}
