/*
 * Turns an export file type value into its enum member name in lower case.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    using System;

    public static class ExportFileTypeHelper
    {
        public static string ToDescriptionString(this ExportFileType val)
        {
            return Enum.GetName(typeof(ExportFileType), val).ToLower();
        }
    }
}
