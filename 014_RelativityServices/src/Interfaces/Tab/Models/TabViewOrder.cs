/*
 * Lists a tab's ID, name and order, with its parent given both by name and artifact ID.
 */
namespace Relativity.Services.Interfaces.Tab.Models
{
using Relativity.Services.Interfaces.Shared.Models;

public class TabViewOrder
{
    public int ArtifactID { get; set; }

    public string Name { get; set; }

    public string Parent { get; set; }

    public int ParentArtifactID { get; set; }

    public int Order { get; set; }
    }
}
