/*
 * Carries one status update: each value is set once by a constructor and read back through
 * getter-only properties, holding an event type, a record position against a total, a message, a
 * counts-toward-total flag and an extra object.
 */
namespace kCura.Windows.Process
{
	public class StatusEventArgs
	{
		private long _currentRecordIndex;
		private long _totalRecords;
		private string _message;
		private EventType _eventType;
		private bool _countsTowardsTotal;
		private object _additionalInfo;

		public long CurrentRecordIndex
		{
			get { return _currentRecordIndex; }
		}

		public long TotalRecords
		{
			get { return _totalRecords; }
		}

		public string Message
		{
			get { return _message; }
		}

		public kCura.Windows.Process.EventType EventType
		{
			get { return _eventType; }
		}

		public bool CountsTowardsTotal
		{
			get { return _countsTowardsTotal; }
		}

		public object AdditionalInfo
		{
			get { return _additionalInfo; }
		}

		public StatusEventArgs(EventType et, long recordNumber, long totalRecords, string message, bool countsTowardsTotal, object additionalInfo)
		{
			_eventType = et;
			_currentRecordIndex = recordNumber;
			_totalRecords = totalRecords;
			_message = message;
			_countsTowardsTotal = countsTowardsTotal;
			_additionalInfo = additionalInfo;
		}

		/// <summary>
		/// Forwards to the full constructor with countsTowardsTotal set to true, so callers that
		/// omit the flag are counted.
		/// </summary>
		public StatusEventArgs(EventType et, long recordNumber, long totalRecords, string message, object additionalInfo)
			: this(et, recordNumber, totalRecords, message, true, additionalInfo)
		{
		}
	}
}
