/*
 * Holds the settings of a pivot: a group-by field and a pivot-on field, each with an optional date
 * part and result limit, plus chart, sort, toggle, page size, object type and name options. Almost
 * every option is nullable, so an unset option can be told apart from an enum's first member.
 */
namespace Relativity.Services.PivotProfile
{
	using Relativity.Services.Field;
	using Relativity.Services.ObjectTypeReference;

	public class PivotBase
	{
		/// <summary>
		/// Enum members take implicit values from 0 in declaration order, e.g. Bar is 0 and Table
		/// is 4, so inserting or reordering members changes their numbers.
		/// </summary>
		public enum ChartOrientationOption
		{
			Horizontal,
			Vertical,
		}

		public enum ChartTypeOption
		{
			Bar,
			Pie,
			Line,
			StackedBar,
			Table,
		}

		public enum DateTimePartOption
		{
			Date,
			Year,
			Month,
			YearMonth,
			Week,
			TwoWeeks,
		}

		public enum ResultLimitOption
		{
			All,
			Top,
			Bottom,
		}

		public enum SortOnOption
		{
			GrandTotal,
			GroupByField,
		}

		public enum SortOrderOption
		{
			Ascending,
			Descending,
		}

		public FieldRef GroupByField { get; set; }

		public DateTimePartOption? GroupByDateTimePart { get; set; }

		public FieldRef PivotOnField { get; set; }

		public DateTimePartOption? PivotOnDateTimePart { get; set; }

		/// <summary>
		/// Paired with the nullable int GroupByResultLimitValue; PivotOnResultLimit has its own
		/// companion value.
		/// </summary>
		public ResultLimitOption? GroupByResultLimit { get; set; }

		public int? GroupByResultLimitValue { get; set; }

		public ResultLimitOption? PivotOnResultLimit { get; set; }

		public int? PivotOnResultLimitValue { get; set; }

		public ChartTypeOption? ChartType { get; set; }

		public ChartOrientationOption? ChartOrientation { get; set; }

		public SortOnOption? SortOn { get; set; }

		public SortOrderOption? SortOrder { get; set; }

		/// <summary>
		/// Not created by PivotBase, so Toggles is null until assigned.
		/// </summary>
		public ToggleOptions Toggles { get; set; }

		/// <summary>
		/// Internal, so these two flags are not visible outside this assembly.
		/// </summary>
		internal bool GroupByFieldIsDateField { get; set; }

		internal bool PivotOnFieldIsDateField { get; set; }

		public int? PageSize { get; set; }

		public bool? SwitchSeries { get; set; }

		public ObjectTypeRef ObjectType { get; set; }

		public string Name { get; set; }

		public class ToggleOptions
		{
			/// <summary>
			/// Sets every flag to false, the same as the bool default.
			/// </summary>
			public ToggleOptions()
			{
				this.ShowBlankValues = false;
				this.ShowGrandTotal = false;
				this.ShowLegend = false;
				this.RotateLabels = false;
				this.StaggerLabels = false;
				this.ShowLabels = false;
				this.ShowSubChart = false;
			}

			public bool ShowBlankValues { get; set; }

			public bool ShowGrandTotal { get; set; }

			public bool ShowLegend { get; set; }

			public bool RotateLabels { get; set; }

			public bool StaggerLabels { get; set; }

			public bool ShowLabels { get; set; }

			public bool ShowSubChart { get; set; }
		}
	}
}
