namespace Relativity.Services.Interfaces.Matter.Models
{
    using System;
    using System.Collections.Generic;

    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;
    using Action = Relativity.Services.Interfaces.Shared.Models.Action;

    /// <summary>
    /// Represents the model for the Matter read response.
    /// </summary>
    public class MatterResponse : DisplayableObjectIdentifier
    {
        /// <summary>
        /// Gets or sets the Cases's Client artifact.
        /// </summary>
        public Securable<DisplayableObjectIdentifier> Client
        {
            // Displayable on the response and a plain ObjectIdentifier on MatterRequest; the
            // request constructor copies Value across.
            get; set;
        }

        /// <summary>
        /// Gets or sets the Case's Number.
        /// </summary>
        public string Number
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Case's Status.
        /// </summary>
        public Securable<DisplayableObjectIdentifier> Status
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Cases's Keywords.
        /// </summary>
        public string Keywords
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Cases's Notes.
        /// </summary>
        public string Notes
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Cases's metadata for permissions.
        /// </summary>
        public Meta Meta
        {
            // Meta and Actions are response-only and are not mapped into MatterRequest.
            get; set;
        }

        /// <summary>
        /// Gets or sets the Case's Created On date.
        /// </summary>
        public DateTime CreatedOn
        {
            // Non-nullable dates read DateTime.MinValue if the service omits them.
            get; set;
        }

        /// <summary>
        /// Gets or sets the user which created the Case.
        /// </summary>
        public DisplayableObjectIdentifier CreatedBy
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Case's Last Modified By.
        /// </summary>
        public DisplayableObjectIdentifier LastModifiedBy
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the Case's Last Modified On date.
        /// </summary>
        public DateTime LastModifiedOn
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the list of Actions required to access the specified resource.
        /// </summary>
        public List<Action> Actions
        {
            // Initialized empty, so Actions is non-null unless the service or a caller assigns
            // null.
            get; set;
        } = new List<Action>();
    }
}
