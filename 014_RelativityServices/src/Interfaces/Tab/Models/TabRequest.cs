/*
 * Holds a tab's settings, built either empty or from a tab response, which it reduces to bare
 * artifact IDs for parent and applications.
 */
namespace Relativity.Services.Interfaces.Tab.Models
{
using System.Collections.Generic;
using System.Linq;

using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

public class TabRequest
{
    public TabRequest()
    {
        this.RelativityApplications = new List<ObjectIdentifier>();
        this.Parent = new Securable<ObjectIdentifier>();
    }

    public TabRequest(TabResponse response)
    {
        this.ArtifactID = response.ArtifactID;
        this.IsDefault = response.IsDefault;
        this.IsVisible = response.IsVisible;
        this.Link = response.Link;
        this.LinkType = response.LinkType;
        this.Name = response.Name;
        // The object type is the same instance the response holds, not a copy.
        this.ObjectType = response.ObjectType;
        this.Order = response.Order;
        // A secured parent stays secured with no value; otherwise only the parent's artifact ID is
        // kept, so its name and GUIDs are dropped.
        this.Parent = response.Parent.Secured ? new Securable<ObjectIdentifier>() { Secured = true } : new Securable<ObjectIdentifier>(new ObjectIdentifier { ArtifactID = response.Parent.Value.ArtifactID });
        // A missing list or missing ViewableItems yields an empty list; viewable applications with
        // IDs 5 and 9 become two identifiers carrying only those IDs.
        this.RelativityApplications = (response.RelativityApplications?.ViewableItems?.Select(app => new ObjectIdentifier { ArtifactID = app.ArtifactID }))?.ToList() ?? new List<ObjectIdentifier>();
    }

    public string Name { get; set; }

    public int Order { get; set; }

    public ObjectTypeIdentifier ObjectType { get; set; }

    public string Link { get; set; }

    public bool? IsDefault { get; set; }

    public bool IsVisible { get; set; }

    public List<ObjectIdentifier> RelativityApplications { get; set; }

    public TabLinkTypeEnum LinkType { get; set; }

    public Securable<ObjectIdentifier> Parent { get; set; }

    public int ArtifactID { get; set; }
    }
}
