namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    /// <summary>
    /// Defines the override view link rule creation model.
    /// </summary>
    public class OverrideViewLinkRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets the url.
        /// </summary>
        public string Url
        {
            // Stored as given, with no URL check in this model.
            get; set;
        }
    }
}
