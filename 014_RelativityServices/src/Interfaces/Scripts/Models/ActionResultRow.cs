/*
 * Holds one result row as an untyped list of cell values.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;

    public class ActionResultRow
    {
        public ActionResultRow() { }

        public List<object> Values { get; set; }
    }
}
