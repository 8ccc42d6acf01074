namespace Relativity.Services.View
{
    /// <summary>
    /// Access check result for a view; the three flags are separate, so a caller may see CanView
    /// true while CanViewCriteriaFields is false.
    /// </summary>
    public class ViewAccessStatus
    {
        /// <summary>
        /// Gets or sets whether the view exists
        /// </summary>
        public bool Exists { get; set; }

        /// <summary>
        /// Gets or sets whether the user has permission to view the view
        /// </summary> 
        public bool CanView { get; set; }

        /// <summary>
        /// Gets or sets whether the user has permission to view the criteria fields 
        /// </summary>
        /// <remarks>A user may have view access permission but not be able to view all criteria fields.</remarks> 
        public bool CanViewCriteriaFields { get; set; }
    }
}
