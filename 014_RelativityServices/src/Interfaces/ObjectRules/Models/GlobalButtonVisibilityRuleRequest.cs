namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    /// <summary>
    /// Defines the global button visibility rule creation model.
    /// </summary>
    public class GlobalButtonVisibilityRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets a value indicating whether the new button is shown.
        /// </summary>
        public bool ShowNew
        {
            // The four Show flags are independent; all false hides every global button.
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
    }
}
