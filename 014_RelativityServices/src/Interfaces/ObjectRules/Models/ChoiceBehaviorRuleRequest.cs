namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Defines the choice behavior rule creation model.
    /// </summary>
    public class ChoiceBehaviorRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets a value indicating whether add is allowed.
        /// </summary>
        public bool AllowAdd
        {
            // The three Allow flags are independent; any combination can be sent.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether delete is allowed.
        /// </summary>
        public bool AllowDelete
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether rename is allowed.
        /// </summary>
        public bool AllowRename
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the field.
        /// </summary>
        public Securable<ObjectIdentifier> Field
        {
            // A Secured field with no Value lets an update keep a field the caller cannot read.
            get; set;
        }
    }
}
