/*
 * Abstract base for script inputs keyed by ID; subclasses add the value.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    public abstract class ScriptInput
    {
        protected ScriptInput() { }

        public string ID { get; set; }
    }
}
