// Stand-in for the FASP transfer SDK's job order and transfer parameters (Aspera.Transfer, not served).
namespace Aspera.Transfer
{
	using System;
	using System.Text;

	/// <summary>What a session moves, from where to where, and how.</summary>
	public class JobOrder
	{
		public JobOrder(FileLocation source, FileLocation destination, XferParams parameters)
		{
			this.Source = source ?? throw new ArgumentNullException(nameof(source));
			this.Destination = destination ?? throw new ArgumentNullException(nameof(destination));
			this.Parameters = parameters ?? new XferParams();
		}

		internal FileLocation Source { get; }

		internal FileLocation Destination { get; }

		internal XferParams Parameters { get; }
	}

	/// <summary>The settings of a session.</summary>
	public class XferParams
	{
		public string cookie { get; set; }

		public bool createDirs { get; set; }

		public Cipher cipher { get; set; }

		public object httpFallback { get; set; }

		public string localLogDir { get; set; }

		public int minimumRateKbps { get; set; }

		public OverwritePolicy overwritePolicy { get; set; }

		public string partialFileSuffix { get; set; }

		public bool persist { get; set; }

		public Policy policy { get; set; }

		public bool preserveDates { get; set; }

		public bool reportSkippedFiles { get; set; }

		public Resume resumeCheck { get; set; }

		public int retryTimeoutS { get; set; }

		public bool saveBeforeOverwriteEnabled { get; set; }

		public int targetRateKbps { get; set; }

		public string token { get; set; }

		public int tcpPort { get; set; }

		public int udpPort { get; set; }

		public int datagramSize { get; set; }

		/// <summary>Gets the settings as text, one per line.</summary>
		public string Dump()
		{
			StringBuilder text = new StringBuilder("XferParams:");
			foreach (var property in typeof(XferParams).GetProperties())
			{
				text.Append(Environment.NewLine).Append("  ").Append(property.Name).Append('=').Append(property.GetValue(this));
			}

			return text.ToString();
		}
	}
}
