namespace Relativity.Services.Security.Models
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    
    /// <summary>
    /// Instance selection menu data: a list of instances.
    /// </summary>
    [DataContract]
    public class HomeMenuModel
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="HomeMenuModel" /> class.
        /// </summary>
        public HomeMenuModel()
        {
            // Starts empty for direct construction; DataContract deserialization skips this
            // constructor.
            this.Instances = new List<InstanceDestination>();
        }

        /// <summary>
        /// List of instances for instance selection menu.
        /// </summary>
        [DataMember]
        public List<InstanceDestination> Instances { get; set; }
    }
}
