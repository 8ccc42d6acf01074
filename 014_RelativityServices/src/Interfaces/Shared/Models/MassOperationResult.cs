/*
 * Reports whether a mass operation succeeded for one object, with the exception when set.
 */
namespace Relativity.Services.Interfaces.Shared.Models
{
using System;

public class MassOperationResult : DisplayableObjectIdentifier
{
    public bool Succeeded { get; set; }
    public Exception Exception { get; set; }
    }
}
