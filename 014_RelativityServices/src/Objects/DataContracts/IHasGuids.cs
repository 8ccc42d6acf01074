/*
 * Adds a settable List of Guid values to the identifying-information contract, replaceable as a
 * whole.
 */
using System;
using System.Collections.Generic;

namespace Relativity.Services.Objects.DataContracts
{
    public interface IHasGuids : IHasIdentifyingInformation
    {
        List<Guid> Guids
        {
            get;
            set;
        }
    }
}
