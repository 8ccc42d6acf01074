/*
 * Returns a script with its identity and name from the base class, its body, category,
 * description, key, report group URL, display settings, warning flag and version, plus audit data,
 * metadata and actions.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System;
    using System.Collections.Generic;

    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;
    using Action = Relativity.Services.Interfaces.Shared.Models.Action;

    public class ScriptResponse : DisplayableObjectIdentifier
    {
        public string Category { get; set; }

        public string Description { get; set; }

        public bool IsLinkedScript { get; set; }

        public string Key { get; set; }

        public string ReportGroupURL { get; set; }

        public string ScriptBody { get; set; }

        public ScriptDisplayType DisplayType { get; set; }

        public bool DisplayWarning { get; set; }

        public string Version { get; set; }
        /// <summary>
        /// Applications come as a securable list, that is the ViewableItems plus a HasSecuredItems
        /// flag, unlike the plain identifier list a ScriptRequest takes.
        /// </summary>
        public SecurableList<DisplayableObjectIdentifier> RelativityApplications { get; set; }
        public DateTime CreatedOn { get; set; }
        public DisplayableObjectIdentifier CreatedBy { get; set; }
        public DisplayableObjectIdentifier LastModifiedBy { get; set; }
        public DateTime LastModifiedOn { get; set; }
        public Meta Meta { get; set; }
        public List<Action> Actions { get; set; }
    }
}
