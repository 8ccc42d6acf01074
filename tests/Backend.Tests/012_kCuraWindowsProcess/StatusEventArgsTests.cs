using kCura.Windows.Process;
using Xunit;

namespace Backend.Tests.WindowsProcess
{
	public class StatusEventArgsTests
	{
		// W1: a status event built with the shorthand overload counts towards the total.
		[Fact]
		public void Shorthand_event_counts_towards_total()
		{
			var e = new StatusEventArgs(EventType.Progress, 3, 10, "row 3", null);
			Assert.True(e.CountsTowardsTotal);
			Assert.Equal(3, e.CurrentRecordIndex);
			Assert.Equal(EventType.Progress, e.EventType);
		}
	}
}
