/*
 * Describes one script parameter: its name and ID, whether it is required, its type, free-form
 * string attributes, and the values offered for it.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System.Collections.Generic;

    public class ScriptParameterDetails
    {
        public ScriptParameterDetails() { }

        public string Name { get; set; }
        public string Id { get; set; }
        public bool IsRequired { get; set; }
        public ScriptParameterType Type { get; set; }
        public Dictionary<string, string> Attributes { get; set; }
        public List<ScriptParameterValue> PossibleValues { get; set; }
    }
}
