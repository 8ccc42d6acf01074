namespace Relativity.Services.Search
{
    using System.Collections.Generic;

    public class CriteriaCollection : CriteriaBase
    {
        public CriteriaCollection()
            : base()
        {
            // An empty list means no conditions.
            Conditions = new List<CriteriaBase>();
        }
        /// <summary>
        /// This collection can be populated with a mixture of <see cref="Criteria"/> and <see cref="CriteriaCollection"/> objects.
        /// </summary>
        public List<CriteriaBase> Conditions { get; set; }

        /// <summary>
        /// How the elements in the <c>Conditions</c> collection should be combined with each other.
        /// </summary>
        public BooleanOperatorEnum BooleanOperator { get; set; }
    }
}
