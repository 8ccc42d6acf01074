namespace Relativity.Transfer
{
    using System;

    using Exceptions;

    /// <summary>
    /// Exposes static methods to convert UNC paths to DocRoot URLs.
    /// 
    /// DocRoot URLs used to be used to send files to the Relativity agents for distributed processing.
    /// This approach is no longer valid, so this class is provided for backward compatibility.
    /// </summary>
    public static class UncPathToDocRootConverter
    {
        private const string FilesPart = "Files";
        /// <summary>
        /// Converts the UNC path to DocRoot based URL.
        /// </summary>
        /// <param name="uncPath">The path of the file in unc format.</param>
        /// <param name="validateConvention">if set to true then the simple validation against the known path structure will happen.</param>
        /// <returns>A DocRoot based URL.</returns>
        /// <exception cref="ArgumentException">uncPath is null or empty.</exception>
        public static string Convert(string uncPath, bool validateConvention = true)
        {
            if (uncPath == null)
            {
                throw new ArgumentException("UNC path cannot be null.");
            }

            // A path made only of whitespace is rejected just like an empty one.
            if (uncPath.Trim().Length == 0)
            {
                throw new ArgumentException("Empty string is not a valid UNC path.");
            }

            string docRootPath = uncPath.Replace('\\', '/');
            if (validateConvention)
            {
                ValidateNamingConvention(docRootPath);
            }

            // The search is ordinal and case-sensitive, and it uses the first occurrence. For
            // example, "//h/Files/a/Files/x.pdf" becomes "//h/".
            int filesPartIndex = docRootPath.IndexOf(FilesPart, StringComparison.Ordinal);
            if (filesPartIndex < 0)
            {
                // The part we are looking for is not in the path, so we should treat the path as a docroot URL
                return docRootPath;
            }
            
            // Everything from the match onwards is removed, including "Files" itself. The result
            // keeps the separator that came before it.
            return docRootPath.Remove(filesPartIndex);
            
        }
       
        /// <summary>
        /// Validates the UNC path against the defined naming convention that UNC path should follow.
        /// The known naming convention is like:
        /// 
        /// \\myhostname\Files\12345\Direct\0\2345\12345\Testfile.pdf
        /// 
        /// Where the reserved work "Files" is in place (short for DocRoot\Files). Where DocRoot is the known location to which the files are mounted.
        /// The Relativity worker provides more flexibility for the DocRoot part of our paths, whereby users can specify any part of the URL that doesn't
        /// need to be passed to our transfer engine.
        /// 
        /// The "Files" part of the path is a legacy heuristics that helped to identify the DocRoot part of the path to passed to our distributed service
        /// for processing.
        /// </summary>
        /// <param name="uncPath">The path of the file to be validated.</param>
        /// <exception cref="FileshareConfigurationException">If the path cannot be validated as valid</exception>
        public static void ValidateNamingConvention(string uncPath)
        {
            // Any occurrence of "Files" passes, even inside a longer segment name.
            int filesPartIndex = uncPath.LastIndexOf(FilesPart);
            if (filesPartIndex < 0)
            {
                throw new FileshareConfigurationException(uncPath);
            }
        }
    }
}
