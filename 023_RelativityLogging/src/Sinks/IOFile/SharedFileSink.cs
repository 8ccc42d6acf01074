/*
 * Periodically writes batches of formatted log events to a shared log file. Several processes can
 * append to the same file safely. The public convenience constructor derives a folder and a base
 * name from the configuration. From these it builds a named lock and a FileManager. The full
 * constructor checks all dependencies. Each batch takes the lock, gets a stream from the file
 * manager, writes and flushes every event, and then closes the stream. The next batch can
 * therefore roll over to a new file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Relativity.Logging.Configuration;
using Relativity.Logging.Tools.FileLock;
using Serilog.Events;
using Serilog.Formatting;
using Serilog.Formatting.Json;
using Serilog.Sinks.PeriodicBatching;

namespace Relativity.Logging.Sinks.IOFile
{
	public class SharedFileSink : PeriodicBatchingSink, IDisposable
	{
		private static readonly string _CONFIG = "config";

		private static readonly string _TEXT_FORMATTER = "textFormatter";

		private static readonly string _MUTEX = "mutex";

		private static readonly string _FILE_MANAGER = "fileManager";

		public const int DefaultBatchSize = 100;

		public static readonly TimeSpan DefaultPeriod = new TimeSpan(0, 0, 0, 5);

		private readonly ITextFormatter _textFormatter;

		private bool _disposed;

		private FileSinkConfig _config;

		private ILoggingMutex _fileLock;

		private IManageFiles _fileManager;

		public SharedFileSink(FileSinkConfig config, LoggerOptions options, ITextFormatter textFormatter, int batchSizeLimit, TimeSpan period)
			: this(config, options, textFormatter, batchSizeLimit, period, new FileHelper(config, options))
		{
		}

		/// <summary>
		/// This overload exists so that one FileHelper can supply both the lock name and the file
		/// folder.
		/// </summary>
		private SharedFileSink(FileSinkConfig config, LoggerOptions options, ITextFormatter textFormatter, int batchSizeLimit, TimeSpan period, FileHelper fileHelper)
			: this(config, textFormatter, batchSizeLimit, period, new LoggingMutex(fileHelper.BaseFileName), new FileManager(config, options, fileHelper.BasePath))
		{
		}

		/// <summary>
		/// This constructor accepts injected dependencies. All four are required, and a null throws
		/// ArgumentNullException with the parameter's name.
		/// </summary>
		public SharedFileSink(FileSinkConfig config, ITextFormatter textFormatter, int batchSizeLimit, TimeSpan period, ILoggingMutex mutex, IManageFiles fileManager)
			: base(batchSizeLimit, period)
		{
			if (config == null)
			{
				throw new ArgumentNullException(_CONFIG);
			}
			if (textFormatter == null)
			{
				throw new ArgumentNullException(_TEXT_FORMATTER);
			}
			if (mutex == null)
			{
				throw new ArgumentNullException(_MUTEX);
			}
			if (fileManager == null)
			{
				throw new ArgumentNullException(_FILE_MANAGER);
			}
			_config = config;
			_textFormatter = textFormatter;
			_fileLock = mutex;
			_fileManager = fileManager;
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
			// The _disposed flag makes sure the lock is disposed only once, even if Dispose runs
			// several times.
			if (!_disposed)
			{
				_fileLock.Dispose();
				_disposed = true;
				base.Dispose(disposing);
			}
		}

		protected override void EmitBatch(IEnumerable<LogEvent> events)
		{
			// Holding the lock for the whole batch keeps events from different processes from
			// interleaving within the file.
			_fileLock.UseLock(delegate
			{
				// The stream is reopened for each batch, so size and date rollover is checked
				// before every write.
				using (StreamWriter s = _fileManager.GetFileStream())
				{
					foreach (LogEvent item in events)
					{
						_textFormatter.Format(item, s);
					}
					s.Flush();
				}
				return true;
			});
		}
	}
}
