/*
 * Returns a tab with its name and identity from the base class, its order, link, visibility and
 * default settings, audit data, object type, parent, applications, metadata and actions.
 */
namespace Relativity.Services.Interfaces.Tab.Models
{
using System;
using System.Collections.Generic;

using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;
using Action = Relativity.Services.Interfaces.Shared.Models.Action;

public class TabResponse : DisplayableObjectIdentifier
{
    /// <summary>
    /// Starts with an empty securable application list and an empty parent securable, while Meta
    /// and Actions stay null until set.
    /// </summary>
    public TabResponse()
    {
        this.RelativityApplications = new SecurableList<DisplayableObjectIdentifier>();
        this.Parent = new Securable<DisplayableObjectIdentifier>();
        this.Meta = null;
        this.Actions = null;
    }

    public int Order { get; set; }
    public string Link { get; set; }
    public bool? IsDefault { get; set; }
    public bool IsVisible { get; set; }
    public SecurableList<DisplayableObjectIdentifier> RelativityApplications { get; set; }
    public TabLinkTypeEnum LinkType { get; set; }

    public DateTime CreatedOn { get; set; }
    public DisplayableObjectIdentifier CreatedBy { get; set; }
    public DisplayableObjectIdentifier LastModifiedBy { get; set; }
    public Meta Meta { get; set; }
    public List<Action> Actions { get; set; }
    public ObjectTypeIdentifier ObjectType { get; set; }
    /// <summary>
    /// TabRequest reads Parent.Value.ArtifactID whenever the parent is not secured, so such a
    /// parent needs a Value.
    /// </summary>
    public Securable<DisplayableObjectIdentifier> Parent { get; set; }
    public DateTime LastModifiedOn { get; set; }
}
}
