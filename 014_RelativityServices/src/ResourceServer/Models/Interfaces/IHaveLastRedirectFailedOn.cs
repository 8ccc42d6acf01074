/*
 * Internal contract for a nullable DateTime LastRedirectFailedOn, so null is allowed.
 */
using System;

namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveLastRedirectFailedOn
    {
        DateTime? LastRedirectFailedOn { get; set; }
    }
}
