/*
 * Identifies an object by artifact ID and a list of GUIDs that starts empty.
 */
namespace Relativity.Services.Interfaces.Shared.Models
{
using System;
using System.Collections.Generic;
using System.Linq;

public class ObjectIdentifier
{
    public ObjectIdentifier()
    {
    }

    public ObjectIdentifier(ObjectIdentifier toCopy)
    {
        if (toCopy == null)
        {
            throw new NullReferenceException();
        }

        this.ArtifactID = toCopy.ArtifactID;
        // The copy gets its own GUID list, so adding to one object's list leaves the other's
        // unchanged.
        this.Guids = toCopy.Guids.ToList();
    }

    public int ArtifactID { get; set; }
    public List<Guid> Guids { get; set; } = new List<Guid>();
}
}
