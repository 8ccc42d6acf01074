/*
 * Refers to an application by ArtifactID, Guids or name, with one constructor for each.
 */
namespace Relativity.Services.RelativityApplication
{
    using System;
    using System.Collections.Generic;

    public class RelativityApplicationRef
    {
        public RelativityApplicationRef()
        {
            this.Guids = new List<Guid>();
        }

        public RelativityApplicationRef(int artifactID)
        {
            this.ArtifactID = artifactID;
            this.Guids = new List<Guid>();
        }
        /// <summary>
        /// Stores the caller's list itself, so later changes to that list show in Guids and null
        /// stays null; each other constructor sets one identifier and starts Guids as an empty
        /// list.
        /// </summary>
        public RelativityApplicationRef(List<Guid> guids)
        {
            this.Guids = guids;
        }
        public RelativityApplicationRef(string name)
        {
            this.Name = name;
            this.Guids = new List<Guid>();
        }

        public int ArtifactID { get; set; }
        public List<Guid> Guids { get; set; }
        public string Name { get; set; }
    }
}
