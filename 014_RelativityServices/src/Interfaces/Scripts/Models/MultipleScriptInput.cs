/*
 * A script input carrying a list of string values under one ID.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
using System.Collections.Generic;

public class MultipleScriptInput : ScriptInput
{
    public MultipleScriptInput() { }

    public List<string> Value { get; set; }
    }
}
