/*
 * Carries a metric name and a string-keyed bag of custom values, starting unnamed with an empty
 * bag.
 */
using System.Collections.Generic;
namespace Relativity.Transfer
{
	public class ApmMetric
	{
		public ApmMetric()
		{
			Initialize();
		}
		public string Name { get; set; }
		public IDictionary<string, object> CustomData { get; private set; }
		private void Initialize()
		{
			CustomData = new Dictionary<string, object>();
			Name = null;
		}
	}
}
