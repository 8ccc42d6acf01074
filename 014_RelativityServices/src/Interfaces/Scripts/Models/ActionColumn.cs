/*
 * Describes one column of an action's result set by its name and data type.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    public class ActionColumn
    {
        public ActionColumn() { }

        public string Name { get; set; }
        public ActionColumnDataType DataType { get; set; }
    }
}
