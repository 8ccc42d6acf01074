/*
 * Adds a nullable, read-write Guid property to the identifying-information contract.
 */
using System;

namespace Relativity.Services.Objects.DataContracts
{
    public interface IHasGuid : IHasIdentifyingInformation
    {
        Guid? Guid
        {
            get;
            set;
        }
    }
}
