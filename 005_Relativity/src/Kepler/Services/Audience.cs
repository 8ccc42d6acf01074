namespace Relativity.Kepler.Services
{
    /// <summary>
    /// Describes the visibility of a particular type or member.
    /// </summary>
    public enum Audience
    {
        /// <summary>
        /// Accessible to only the current type.
        /// </summary>
        Private,
    
        /// <summary>
        /// Accesible to anyone.
        /// </summary>
        Public,

        /// <summary>
        /// Accessible only to other Relativity assemblies and Relativity.Shared assemblies.
        /// </summary>
        Internal,

        /// <summary>
        /// Intended to be used for testing purposes only.
        /// </summary>
        Testing,

        /// <summary>
        /// Accessible only to members of the product's own services.
        /// </summary>
        Member,
    }
}
