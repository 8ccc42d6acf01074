namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Defines the default layout on new rule creation model.
    /// </summary>
    public class DefaultLayoutOnNewRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets the layout.
        /// </summary>
        public Securable<ObjectIdentifier> Layout
        {
            // Securable, so a layout hidden from the caller can be kept as Secured.
            get; set;
        }
    }
}
