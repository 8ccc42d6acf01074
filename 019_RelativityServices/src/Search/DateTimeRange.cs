namespace Relativity.Services.Search
{
    using System;

    /// <summary>
    /// The dates a date condition runs between.
    /// </summary>
    public class DateTimeRange
    {
        public DateTime StartDate { get; set; }

        public DateTime EndDate { get; set; }
    }
}
