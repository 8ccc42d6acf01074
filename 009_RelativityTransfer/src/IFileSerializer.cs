namespace Relativity.Transfer
{
    /// <summary>
    ///     Serialized and deserializes objects to and from a file.
    /// </summary>
    internal interface IFileSerializer
    {
        #region Methods

        /// <summary>
        ///     Serializes the specified object.
        /// </summary>
        /// <param name="value">
        ///     The object to serialize.
        /// </param>
        /// <param name="file">
        ///     The file path to the object.
        /// </param>
        void Serialize(object value, string file);

        /// <summary>
        ///     Deserializes the specified file.
        /// </summary>
        /// <typeparam name="T">
        ///     The type to deserialize.
        /// </typeparam>
        /// <param name="file">
        ///     The file path to the object.
        /// </param>
        /// <returns>
        ///     The deserialized object.
        /// </returns>
        T Deserialize<T>(string file);

        #endregion Methods
    }
}
