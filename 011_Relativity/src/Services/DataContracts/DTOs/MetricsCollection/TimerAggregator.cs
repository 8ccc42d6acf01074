/*
 * Collects timer readings as a count and a running sum. Updates and flushes run under one lock,
 * and a flush returns the mean and resets both to zero.
 */
namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
    public class TimerAggregator
    {
        private readonly object _updateLock = new object();

        public TimerAggregator()
        {
            NumValues = 0;
            RunningSum = 0;
        }

        public TimerAggregator(double initialValue)
        {
            NumValues = 1;
            RunningSum = initialValue;
        }

        public TimerAggregator Update(double timerValue)
        {
            lock (_updateLock)
            {
                NumValues += 1;
                RunningSum += timerValue;
            }

            // Returns itself, so a call to Update can be chained.
            return this;
        }

        public double FlushAverage()
        {
            double average;
            lock (_updateLock)
            {
                // With no values the result is 0, which avoids dividing by zero. Example: sum 30
                // over 3 values gives 10, then both fields go back to 0.
                average = NumValues > 0 ? RunningSum / NumValues : 0;
                RunningSum = 0;
                NumValues = 0;
            }

            return average;
        }

        public long NumValues { get; internal set; }

        public double RunningSum { get; internal set; }
    }
}
