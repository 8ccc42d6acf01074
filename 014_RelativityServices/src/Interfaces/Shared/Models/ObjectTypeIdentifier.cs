/*
 * Adds a name and an artifact type ID to an object identifier.
 */
namespace Relativity.Services.Interfaces.Shared.Models
{
public class ObjectTypeIdentifier : ObjectIdentifier
    {
        public string Name { get; set; }

        public int ArtifactTypeID { get; set; }
    }
}
