/*
 * Returns one page of action results: its rows and columns, the total row count, where this page
 * starts and how many rows it holds.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;

    public class ActionResultsQueryResponse
    {
        public ActionResultsQueryResponse() { }
        public int TotalCount { get; set; }
        public List<ActionResultRow> Rows { get; set; }
        public List<ActionColumn> Columns { get; set; }
        public int CurrentStartIndex { get; set; }
        public int ResultCount { get; set; }
    }
}
