/*
 * Holds names marked unsupported or read-only; both lists start empty so callers can add without
 * null checks.
 */
namespace Relativity.Services.Interfaces.Shared.Models
{
using System.Collections.Generic;

public class Meta
{
    public Meta()
    {
        this.Unsupported = new List<string>();
        this.ReadOnly = new List<string>();
    }

    public List<string> Unsupported { get; set; }
    public List<string> ReadOnly { get; set; }
}
}
