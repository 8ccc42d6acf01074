namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    /// <summary>
    /// Defines the override edit link rule creation model.
    /// </summary>
    public class OverrideEditLinkRuleRequest : BaseObjectRuleRequest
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
