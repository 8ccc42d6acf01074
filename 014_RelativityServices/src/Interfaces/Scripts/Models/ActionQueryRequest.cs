namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;

    /// <summary>
    /// Filters and orders the result rows of a script action.
    /// </summary>
    public class ActionQueryRequest
    {
        public string Condition { get; set; }
        public List<ActionColumnSort> Sorts { get; set; }
    }
}
