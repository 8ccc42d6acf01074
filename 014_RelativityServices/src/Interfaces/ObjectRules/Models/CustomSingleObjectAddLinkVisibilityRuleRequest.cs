namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    /// <summary>
    /// Defines the custom single object add link visibility rule creation model.
    /// </summary>
    public class CustomSingleObjectAddLinkVisibilityRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets a value indicating whether the add link is shown.
        /// </summary>
        public bool ShowAddLink
        {
            // The only rule-specific setting; everything else comes from the base request.
            get; set;
        }
    }
}
