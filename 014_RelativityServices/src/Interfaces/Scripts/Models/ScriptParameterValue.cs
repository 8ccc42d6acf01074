/*
 * One selectable parameter value, pairing an identifier with its display text.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    public class ScriptParameterValue
    {
        public ScriptParameterValue() { }

        public string Identifier { get; set; }
        public string DisplayValue { get; set; }
    }
}
