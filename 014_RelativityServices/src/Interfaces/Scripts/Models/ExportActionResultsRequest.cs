/*
 * Wraps the action query whose results are to be exported.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
    public class ExportActionResultsRequest
    {
        public ExportActionResultsRequest() { }
        public ActionQueryRequest QueryRequest { get; set; }
    }
}
