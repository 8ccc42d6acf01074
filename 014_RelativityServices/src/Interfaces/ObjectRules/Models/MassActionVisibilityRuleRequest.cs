namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    /// <summary>
    /// Defines the mass action visibility rule creation model.
    /// </summary>
    public class MassActionVisibilityRuleRequest : BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets a value indicating whether the mass copy button is shown.
        /// </summary>
        public bool ShowMassCopy
        {
            // Each mass button flag is set on its own; false hides only that button.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the mass edit button is shown.
        /// </summary>
        public bool ShowMassEdit
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the mass replace button is shown.
        /// </summary>
        public bool ShowMassReplace
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the mass tally button is shown.
        /// </summary>
        public bool ShowMassTally
        {
            get; set;
        }
    }
}
