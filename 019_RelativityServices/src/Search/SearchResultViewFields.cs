/*
 * Splits fields into two lists, those included and those not included. The constructor creates
 * both lists empty so callers can add to them without null checks.
 */
namespace Relativity.Services.Search
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    using Field = Relativity.Services.Field;

    public class SearchResultViewFields
    {
        public SearchResultViewFields()
        {
            FieldsIncluded = new List<Field.FieldRef>();
            FieldsNotIncluded = new List<Field.FieldRef>();
        }

        public List<Field.FieldRef> FieldsIncluded { get; set; }

        public List<Field.FieldRef> FieldsNotIncluded { get; set; }
    }
}
