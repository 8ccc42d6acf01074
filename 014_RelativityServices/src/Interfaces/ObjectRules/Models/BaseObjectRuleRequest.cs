namespace Relativity.Services.Interfaces.ObjectRules.Models
{
    using System.Collections.Generic;

    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Defines the base object rule creation model.
    /// </summary>
    public class BaseObjectRuleRequest
    {
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        public string Name
        {
            // Every concrete rule request inherits Name, ObjectType and RelativityApplications
            // from this base.
            get; set;
        }

        /// <summary>
        /// Gets or sets the object type.
        /// </summary>
        public ObjectTypeIdentifier ObjectType
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the applications.
        /// </summary>
        public List<ObjectIdentifier> RelativityApplications
        {
            // Plain identifiers; the rule response returns applications as a SecurableList.
            get; set;
        }
    }
}
