namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Defines the field sublist button visibility rule creation model.
    /// </summary>
    public class SubListButtonVisibilityRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets the field.
        /// </summary>
        public Securable<ObjectIdentifier> Field
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the choice to map to this layout.
        /// </summary>
        public Securable<ObjectIdentifier> Choice
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the subList object.
        /// </summary>
        public Securable<ObjectTypeIdentifier> SubListObject
        {
            // The type differs from the response's SubListObjectIdentifier; see the constructor
            // for the mapping.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the new button is shown.
        /// </summary>
        public bool ShowNew
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the delete button is shown.
        /// </summary>
        public bool ShowDelete
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the link button is shown.
        /// </summary>
        public bool ShowLink
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the unlink button is shown.
        /// </summary>
        public bool ShowUnlink
        {
            get; set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SubListButtonVisibilityRuleRequest"/> class.
        /// </summary>
        public SubListButtonVisibilityRuleRequest()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SubListButtonVisibilityRuleRequest"/> class from an <see cref="ObjectRuleResponse"/>.
        /// </summary>
        /// <param name="objectRuleResponse">The <see cref="ObjectRuleResponse"/> that will be used as the source for the request.</param>
        public SubListButtonVisibilityRuleRequest(ObjectRuleResponse objectRuleResponse)
        {
            // A null source is rejected before any member is read.
            if (objectRuleResponse == null)
            {
                throw new ArgumentNullException(nameof(objectRuleResponse));
            }

            // Only members meaningful to a sublist button rule are copied; other rule flags on the
            // response are ignored.
            this.Name = objectRuleResponse.Name;
            this.ObjectType = objectRuleResponse.ObjectType;
            this.ShowNew = objectRuleResponse.ShowNew;
            this.ShowDelete = objectRuleResponse.ShowDelete;
            this.ShowLink = objectRuleResponse.ShowLink;
            this.ShowUnlink = objectRuleResponse.ShowUnlink;

            // A null application list on the response leaves this null. A list with null
            // ViewableItems becomes an empty list, and hidden items are dropped.
            if (objectRuleResponse.RelativityApplications != null)
             {
                this.RelativityApplications = objectRuleResponse.RelativityApplications.ViewableItems != null ? new List<ObjectIdentifier>(objectRuleResponse.RelativityApplications.ViewableItems) : new List<ObjectIdentifier>();
            }

            if (objectRuleResponse.Field != null)
            {
                // A visible field is re-wrapped as an ObjectIdentifier. A secured one is sent back
                // as Secured with no Value, so the service keeps the existing one.
                this.Field = !objectRuleResponse.Field.Secured ? new ObjectIdentifier(objectRuleResponse.Field.Value) : new Securable<ObjectIdentifier>() { Secured = true };
            }

            if (objectRuleResponse.Choice != null)
            {
                // Same secured-preserving rule as Field, applied to Choice.
                this.Choice = !objectRuleResponse.Choice.Secured? new ObjectIdentifier(objectRuleResponse.Choice.Value) : new Securable<ObjectIdentifier>() { Secured = true };
            }

            if (objectRuleResponse.SubListObject != null)
            {
                // Secured sublist objects are passed back as Secured only; nothing from Value is
                // read.
                if (objectRuleResponse.SubListObject.Secured)
                {
                    this.SubListObject = new Securable<ObjectTypeIdentifier>() { Secured = true };
                    // The sublist object is the last block, so returning here skips nothing else.
                    return;
                }

                // An unsecured entry with a null Value leaves SubListObject null.
                if (objectRuleResponse.SubListObject.Value != null)
                {
                    var subListObjectIdentifier = objectRuleResponse.SubListObject.Value;

                    // ListType and ObjectTypeName have no counterpart and are dropped. Guids is
                    // copied into a new list, or becomes empty when null, so the request never
                    // shares the response's list.
                    this.SubListObject = new ObjectTypeIdentifier()
                                             {
                                                 ArtifactID = subListObjectIdentifier.ArtifactID,
                                                 ArtifactTypeID = subListObjectIdentifier.ArtifactTypeID,
                                                 Guids = subListObjectIdentifier.Guids != null
                                                             ? subListObjectIdentifier.Guids.ToList()
                                                             : new List<Guid>(),
                                                 Name = subListObjectIdentifier.Name,
                                             };
                }
            }
        }
    }
}
