/*
 * Adds a display name to an object's artifact ID and GUIDs.
 */
namespace Relativity.Services.Interfaces.Shared.Models
{
    public class DisplayableObjectIdentifier : ObjectIdentifier
    {
        public string Name { get; set; }
    }
}
