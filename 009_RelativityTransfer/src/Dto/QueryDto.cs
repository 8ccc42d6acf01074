/*
 * Builds the query body sent as JSON under "query": a quoted condition string and the list of
 * fields to return.
 */
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class QueryDto
    {
        public QueryDto()
        {
            Query = new QueryRefDto();
        }

        [JsonProperty(PropertyName = "query", NullValueHandling = NullValueHandling.Ignore)]
        public QueryRefDto Query { get; set; }

        public static QueryDto CreateQuery(string condition)
        {
            return CreateQuery(condition, new string[0]);
        }

        public static QueryDto CreateQuery(string condition, IEnumerable<string> fields)
        {
            NormalizeCondition(ref condition);
            // ToList throws ArgumentNullException when fields is null, so callers must pass an
            // empty sequence rather than null.
            List<string> fieldsList = fields.ToList();
            // An empty field list becomes ["*"], and the one-argument CreateQuery relies on this
            // to request all fields.
            if (fieldsList.Count == 0)
            {
                fieldsList.Add("*");
            }

            return new QueryDto() { Query = new QueryRefDto() { Condition = condition, Fields = fieldsList } };
        }

        /// <summary>
        /// Checks each end separately: x becomes "x", "x becomes "x", and a null or empty condition
        /// is left unchanged.
        /// </summary>
        public static void NormalizeCondition(ref string condition)
        {
            if (string.IsNullOrEmpty(condition))
            {
                return;
            }

            if (!condition.StartsWith("\"", System.StringComparison.OrdinalIgnoreCase))
            {
                condition = "\"" + condition;
            }

            if (!condition.EndsWith("\"", System.StringComparison.OrdinalIgnoreCase))
            {
                condition = condition + "\"";
            }
        }
    }
}
