namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Defines the default layout rule creation model.
    /// </summary>
    public class DefaultLayoutRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets the default layout on this field.
        /// </summary>
        public Securable<ObjectIdentifier> Field
        {
            // Field, Layout and Choice are each secured separately; any one of them may be hidden
            // while the others carry values.
            get; set;
        }

        /// <summary>
        /// Gets or sets the layout to apply by default on this field.
        /// </summary>
        public Securable<ObjectIdentifier> Layout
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
        /// Gets or sets a value indicating whether the layout can change.
        /// </summary>
        public bool AllowLayoutChange
        {
            // A plain bool, so an omitted value is false.
            get; set;
        }
    }
}
