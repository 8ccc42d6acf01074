namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    /// <summary>
    /// Defines the new button override rule creation model.
    /// </summary>
    public class NewButtonOverrideRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets the url.
        /// </summary>
        public string Url
        {
            // Passed through as given; this model applies no URL validation.
            get; set;
        }
    }
}
