// Stand-in for the FASP transfer SDK's session and file statistics and its listener and exception
// (Aspera.Transfer, not served).
namespace Aspera.Transfer
{
	using System;

	/// <summary>Receives a session's events.</summary>
	public interface FileTransferListener
	{
		void fileSessionEvent(TransferEvent transferEvent, SessionStats sessionStats, FileStats fileStats);
	}

	/// <summary>A session's figures at the time of an event.</summary>
	public class SessionStats
	{
		public string SessionId { get; set; }

		public SessionState State { get; set; }

		public int ErrorCode { get; set; }

		public string ErrorDescription { get; set; }

		public long PreCalcTotalFiles { get; set; }

		public long PreCalcTotalBytes { get; set; }

		public long TotalWrittenBytes { get; set; }

		public long FilesComplete { get; set; }

		public long FilesFailed { get; set; }

		public long ElapsedUSec { get; set; }

		internal SessionStats Copy()
		{
			return (SessionStats)this.MemberwiseClone();
		}

		public override string ToString()
		{
			return $"SessionId={this.SessionId}, State={this.State}, FilesComplete={this.FilesComplete}, FilesFailed={this.FilesFailed}, TotalWrittenBytes={this.TotalWrittenBytes}, ElapsedUSec={this.ElapsedUSec}, ErrorCode={this.ErrorCode}";
		}
	}

	/// <summary>One file's figures at the time of an event.</summary>
	public class FileStats
	{
		/// <summary>Gets or sets the source path, as the file was added.</summary>
		public string name { get; set; }

		public FileState state { get; set; }

		public int errCode { get; set; }

		public string errDescription { get; set; }

		public long writtenBytes { get; set; }
	}

	/// <summary>Thrown when the manager refuses a call.</summary>
	[Serializable]
	public class FaspManagerException : Exception
	{
		public FaspManagerException(string message)
			: base(message)
		{
		}
	}
}
