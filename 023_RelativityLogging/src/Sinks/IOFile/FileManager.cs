/*
 * Chooses and opens the log file for the file sink. Names follow the pattern
 * system_yyyyMMdd_counter.log, and dates are in UTC. The counter rolls to a new file whenever the
 * current one reaches the size cap. The first call, and the first call on each later UTC day,
 * rescan the folder for the highest counter already in use today. Other processes can then
 * continue numbering where they left off. GetFileStream, which is called once per batch, runs this
 * naming logic and then opens the file for appending.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Relativity.Logging.Configuration;
using Relativity.Logging.Tools;

namespace Relativity.Logging.Sinks.IOFile
{
	public class FileManager : IManageFiles
	{
		private static readonly char _UNDERSCORE = '_';

		private static readonly string _NUMBER_REGEX = "\\d+";

		private static readonly string _FAILED_DIRECTORY_CREATE = "Failed to create directory {0}: {1}";

		/// <summary>
		/// This is the suffix of the current file. It only rises within a day and is reset by the
		/// daily rescan.
		/// </summary>
		private int _counter;

		private const string _FILE_NAME_SEARCH_PATTERN = "{0}_{1}_*";

		private const string _FILE_NAME_FORMAT = "{0}_{1}_{2}.log";

		private const string _DATE_FORMAT = "yyyyMMdd";

		private long _maxFileBytes;

		private LoggerOptions _options;

		private string _path;

		/// <summary>
		/// This is midnight UTC after the last rescan. Its default value of MinValue forces a
		/// rescan on the first call.
		/// </summary>
		private DateTime _nextDay;

		private const long _MB_BYTES = 1048576L;

		public FileManager(FileSinkConfig config, LoggerOptions options, string path)
		{
			// Sizes below 1 MB fall back to 1000 MB. For example, 0 gives 1000 × 1048576 =
			// 1,048,576,000 bytes.
			int num = ((config.MaxFileSizeInMB >= 1) ? config.MaxFileSizeInMB : 1000);
			_maxFileBytes = (long)num * 1048576L;
			_counter = 0;
			_options = options;
			_path = path;
		}

		public StreamWriter GetFileStream()
		{
			string text = BestFileName();
			TryCreateDirectory(text);
			// Sharing read, write and delete access lets several processes and log readers open
			// the same file at once. Append mode always writes at the end.
			FileStream stream = File.Open(text, FileMode.Append, FileAccess.Write, FileShare.ReadWrite | FileShare.Delete);
			// Encoding.Unicode writes UTF-16 little-endian text.
			return new StreamWriter(stream, Encoding.Unicode);
		}

		public string BestFileName()
		{
			string dateString = GetDateName(DateTime.UtcNow);
			return GetFullPath(dateString);
		}

		private string GetFullPath(string dateString)
		{
			string path = string.Format(_FILE_NAME_FORMAT, _options.System, dateString, _counter);
			string text = Path.Combine(_path, path);
			FileInfo fileInfo = new FileInfo(text);
			// Full files are skipped by recursion. For example, if _0 and _1 are both at the cap,
			// the counter goes to 2 and _2 is returned. This can happen even though _2 does not
			// exist yet.
			if (fileInfo.Exists && fileInfo.Length >= _maxFileBytes)
			{
				_counter++;
				text = GetFullPath(dateString);
			}
			return text;
		}

		public string GetDateName(DateTime now)
		{
			if (_nextDay <= now)
			{
				_counter = GetCurrentCount(_path, _options);
				_nextDay = now.AddDays(1.0).Date;
			}
			return now.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
		}

		private void TryCreateDirectory(string path)
		{
			try
			{
				string directoryName = Path.GetDirectoryName(path);
				if (!string.IsNullOrWhiteSpace(directoryName) && !Directory.Exists(directoryName))
				{
					Directory.CreateDirectory(directoryName);
				}
			}
			catch (Exception arg)
			{
				InternalLogger.Write(string.Format(_FAILED_DIRECTORY_CREATE, path, arg), _options);
			}
		}

		/// <summary>
		/// Returns the highest numeric suffix among today's files, or 0 if there are none. It also
		/// returns 0 if the only suffix found is 0, because then the list is empty, Max throws, and
		/// the catch keeps the result at 0.
		/// </summary>
		private int GetCurrentCount(string path, LoggerOptions options)
		{
			int result = 0;
			try
			{
				if (!string.IsNullOrWhiteSpace(path) && Directory.Exists(path))
				{
					string arg = DateTime.UtcNow.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
					string searchPattern = string.Format(_FILE_NAME_SEARCH_PATTERN, options.System, arg);
					string[] files = Directory.GetFiles(path, searchPattern);
					if (files.Length != 0)
					{
						List<int> list = new List<int>();
						string[] array = files;
						foreach (string text in array)
						{
							// For a file ending in "_3.log", the substring is "_3.log" and the
							// regex extracts 3.
							int num = text.LastIndexOf(_UNDERSCORE);
							string input = text.Substring(num);
							int result2 = 0;
							int.TryParse(Regex.Match(input, _NUMBER_REGEX).Value, out result2);
							if (result2 > 0)
							{
								list.Add(result2);
							}
						}
						result = list.Max();
					}
				}
			}
			catch
			{
			}
			return result;
		}
	}
}
