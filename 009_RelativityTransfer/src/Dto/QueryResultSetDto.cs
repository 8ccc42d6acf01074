/*
 * Holds a set of query results with a token, a total count, a success flag and a message. The
 * constructor starts with empty strings and an empty result list. CreateExceptionMessage fills a
 * resource template with the full type name of T and the message.
 */
using System.Collections.Generic;
using System.Globalization;
using Newtonsoft.Json;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class QueryResultSetDto<T> where T : class
    {
        public QueryResultSetDto()
        {
            QueryToken = string.Empty;
            Message = string.Empty;
            Results = new List<QueryResultDto<T>>();
        }

        [JsonProperty(PropertyName = "QueryToken")]
        public string QueryToken { get; set; }

        [JsonProperty(PropertyName = "TotalCount")]
        public int TotalCount { get; set; }

        [JsonProperty(PropertyName = "Success")]
        public bool Success { get; set; }

        [JsonProperty(PropertyName = "Message")]
        public string Message { get; set; }

        [JsonProperty(PropertyName = "Results", NullValueHandling = NullValueHandling.Ignore)]
        public List<QueryResultDto<T>> Results { get; set; }

        /// <summary>
        /// Formats with the current culture, so the result follows the running thread's locale
        /// settings.
        /// </summary>
        public string CreateExceptionMessage() 
            => string.Format(CultureInfo.CurrentCulture, CoreStrings.QueryResultErrorMessage, typeof(T).FullName, Message);
    }
}
