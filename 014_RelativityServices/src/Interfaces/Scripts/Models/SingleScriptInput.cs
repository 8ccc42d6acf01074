/*
 * A script input carrying one string value under its ID.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
public class SingleScriptInput : ScriptInput
{
    public SingleScriptInput() { }

    public string Value { get; set; }
    }
}
