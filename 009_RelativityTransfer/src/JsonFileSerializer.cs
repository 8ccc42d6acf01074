namespace Relativity.Transfer
{
    using System.IO;

    using Newtonsoft.Json;

    /// <summary>
    /// Represent a file serializer which serializes a CLR object to JSON format.
    /// </summary>
    internal class JsonFileSerializer : IFileSerializer
    {
        /// <inheritdoc />
        public void Serialize(object value, string file)
        {
            // FileMode.Create truncates an existing file, so a failure partway through leaves a
            // partial or empty file and not the old content.
            using (FileStream fs = File.Open(file, FileMode.Create, FileAccess.ReadWrite))
            {
                using (StreamWriter sw = new StreamWriter(fs))
                {
                    using (JsonTextWriter writer = new JsonTextWriter(sw))
                    {
                        // Reference tracking is off, so shared references are written as
                        // duplicates and a cyclic graph fails to serialize.
                        JsonSerializer serializer = new JsonSerializer
                                                        {
                                                            Formatting = Formatting.Indented,
                                                            PreserveReferencesHandling = PreserveReferencesHandling.None
                                                        };
                        serializer.Serialize(writer, value);
                        // The writer is flushed before the using blocks dispose the stream.
                        writer.Flush();
                    }
                }
            }
        }

        /// <inheritdoc />
        T IFileSerializer.Deserialize<T>(string file)
        {
            return JsonFileSerializer.Deserialize<T>(file);
        }

        /// <summary>
        /// Deserializes a file into a CLR object.
        /// </summary>
        /// <param name="file">A local file path.</param>
        /// <typeparam name="T">A CLR type of the object returned by the method.</typeparam>
        /// <returns>An instance of a CLR object which matches the JSON content.</returns>
        public static T Deserialize<T>(string file)
        {
            using (StreamReader fs = new StreamReader(file))
            {
                using (JsonReader reader = new JsonTextReader(fs))
                {
                    // Default serializer settings, so an empty file returns the default of T
                    // rather than throwing.
                    return new JsonSerializer().Deserialize<T>(reader);
                }
            }
        }
    }
}
