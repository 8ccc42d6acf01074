/*
 * Requests an export of a script report in the chosen file type.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    public class ExportScriptReportRequest
    {
        public ExportScriptReportRequest() { }

        public ExportFileType FileType { get; set; }
    }
}
