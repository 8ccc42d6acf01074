/*
 * Refers to an object type by descriptor artifact type ID, Guids or name, with one constructor for
 * each.
 */
namespace Relativity.Services.ObjectTypeReference
{
	using System;

	public class ObjectTypeRef
	{
		public ObjectTypeRef()
		{
			this.Guids = new Guid[0];
		}

		public ObjectTypeRef(int descriptorArtifactTypeID)
		{
			this.DescriptorArtifactTypeID = descriptorArtifactTypeID;
			this.Guids = new Guid[0];
		}
        /// <summary>
        /// Stores the caller's array itself, so passing null leaves Guids null; every other
        /// constructor sets an empty array, and none sets ArtifactID, which stays 0.
        /// </summary>
        public ObjectTypeRef(Guid[] guids)
        {
            this.Guids = guids;
        }
        public ObjectTypeRef(string name)
        {
            this.Name = name;
            this.Guids = new Guid[0];
        }

        public int DescriptorArtifactTypeID { get; set; }

        public Guid[] Guids { get; set; }

        public string Name { get; set; }

        public int ArtifactID { get; set; }
    }
}
