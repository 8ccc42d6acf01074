/*
 * Configures one pivot: the object query to pivot over, the artifact type, the fields to group by
 * and pivot on, and their date groupings. It also holds row and column limits, a timeout and
 * output options. The constructor sets both date groupings to Date, while the limits and the
 * timeout start at zero.
 */
using Relativity.Services.Field;
using Relativity.Services.ObjectQuery;

namespace Relativity.Services.Pivot
{
	public class PivotSettings
	{
		public PivotSettings()
		{
			GroupByDateGrouping = PivotDateGrouping.Date;
			PivotOnDateGrouping = PivotDateGrouping.Date;
		}

		public Query ObjectSetQuery { get; set; }
		public int ArtifactTypeID { get; set; }
		public FieldRef GroupBy { get; set; }
		public FieldRef PivotOn { get; set; }
		public PivotDateGrouping GroupByDateGrouping { get; set; }
		public PivotDateGrouping PivotOnDateGrouping { get; set; }
		public int MaximumNumberOfColumns { get; set; }
		public int MaximumNumberOfRows { get; set; }
		public int Timeout { get; set; }
		public bool RawDataOnly { get; set; }
		public bool? ConvertNumberFieldValuesToString { get; set; }
	}
}
