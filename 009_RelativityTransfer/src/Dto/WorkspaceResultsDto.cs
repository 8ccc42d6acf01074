/*
 * Wraps one set of workspace results together with the counts the response reports.
 */
using System.Collections.Generic;

using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <inheritdoc cref="WorkspaceResults"/>
    [JsonObject(MemberSerialization.OptIn)]
    internal class WorkspaceResultsDto
    {
        public WorkspaceResultsDto()
        {
            // A fresh instance holds an empty list. A payload whose Results is null is skipped by
            // its null handling, which leaves this list in place.
            Results = new List<WorkspaceDto>();
            ResultCount = 0;
            TotalResultCount = 0;
        }

        /// <summary>
        /// Neither count is compared with Results.Count; both are taken as sent.
        /// </summary>
        [JsonProperty(PropertyName = "TotalResultCount")]
        public int TotalResultCount { get; set; }

        [JsonProperty(PropertyName = "ResultCount")]
        public int ResultCount { get; set; }

        [JsonProperty(PropertyName = "Results", NullValueHandling = NullValueHandling.Ignore)]
        public List<WorkspaceDto> Results { get; set; }
    }
}
