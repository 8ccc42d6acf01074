namespace Fentaza.Relativity.Client.Utils
{
    static class Formatting
    {
        /// <summary>
        /// One CSV cell: a value holding a comma, a quote or a line break is quoted, with its
        /// quotes doubled.
        /// </summary>
        public static string EncodeForCsv(string value)
        {
            if (value == null)
            {
                return "";
            }
            if (value.IndexOfAny(new[] { ',', '"', '\r', '\n' }) < 0)
            {
                return value;
            }
            return "\"" + value.Replace("\"", "\"\"") + "\"";
        }
    }
}
