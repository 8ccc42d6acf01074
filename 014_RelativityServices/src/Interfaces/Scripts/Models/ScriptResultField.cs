/*
 * Names a script result field and its object-query field type.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    public class ScriptResultField
    {
        public string Name { get; set; }
        public Objects.DataContracts.FieldType FieldType { get; set; }
    }
}
