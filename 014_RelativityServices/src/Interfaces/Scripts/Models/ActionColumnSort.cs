/*
 * Names a result column to sort by and the direction, using the shared object-query sort
 * enumeration.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using SortEnum = Relativity.Services.Objects.DataContracts.SortEnum;

    public class ActionColumnSort
    {
        public ActionColumnSort() { }
        public string ColumnName { get; set; }
        public SortEnum Direction { get; set; }
    }
}
