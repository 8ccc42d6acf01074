/*
 * Reads a load file (a Concordance .dat or CSV for documents, or an Opticon .opt for images) and
 * imports its rows into a workspace through the Relativity Import API, several worker threads at a
 * time. The constructor drives everything in a fixed order: parse arguments, map a UNC load-file
 * folder to a drive letter, read the optional mapping and settings JSON, split the rows into one
 * DataTable per thread, open the error report, run the threads, write the error files, retry
 * retriable rows, and unmap the drive. Each EventHandler owns one table and shares by reference
 * the retriable-row dictionary, the error line set, the error column map and the report writer.
 * Threads that hit a fatal error are restarted up to threadRetries times, and a watchdog aborts
 * any thread that shows no progress for threadTimeoutSec.
 */
using System;
using System.Collections.Generic;
using System.Data;
using kCura.Relativity.ImportAPI;
using Microsoft.VisualBasic.FileIO;
using System.Threading;
using System.Linq;
using ZetaLongPaths;
using System.IO;
using Fentaza.Relativity.Client.Models;
using Fentaza.Relativity.Client.Utils;
using Newtonsoft.Json;
using System.Text.RegularExpressions;
using Microsoft.Win32;

namespace Fentaza.Relativity.Client
{
	class Program
	{
		/// <summary>
		/// Import runs a native document job over a .dat or .csv; ImageImport runs an image job
		/// over an .opt.
		/// </summary>
		enum Action
		{
			Import,
			ImageImport
		};
		/// <summary>
		/// BearerToken is chosen when the user name argument is "none"; the password argument then
		/// holds the token.
		/// </summary>
		enum AuthMethod
		{
			Password,
			BearerToken
		};

		Action action;
		string url;
		string username;
		string password;
		/// <summary>
		/// Holds a root such as "Z:\" with its trailing backslash, or null when no drive was
		/// mapped.
		/// </summary>
		string mappedDriveLetter;
		/// <summary>
		/// The load file's folder as given, before any drive remap, used to rewrite file paths
		/// found in the rows.
		/// </summary>
		ZlpDirectoryInfo originalLoadFileInfoDirectory;
		ZlpFileInfo mappingFileInfo;
		ZlpFileInfo settingsFileInfo;
		ZlpFileInfo loadfileFileInfo;
		/// <summary>
		/// Set to null during retry passes so that writeErrorFiles writes no error-lines file.
		/// </summary>
		ZlpFileInfo loadfileErrorLinesFileInfo;
		ZlpFileInfo loadfileErrorReportFileInfo;
		TextWriter loadfileErrorReportTextWriter;
		AuthMethod authMethod;
		int workspaceId;
		/// <summary>
		/// In image import this value is also used as the overlay identity field id, and as the
		/// destination folder only when above zero.
		/// </summary>
		int folderId;

		const int maxThreadsCount = 8;
		/// <summary>
		/// Polling interval of the watchdog loop in runThreads.
		/// </summary>
		const int threadCheckIntervalSec = 1;

		string timestamp;
		int threadCount;
		int threadTimeoutSec;
		int threadRetries;
		bool patchInvalidFieldEntries;
		Mapping mapping;
		Settings settings = new Settings();
		HashSet<int> loadfileLineIdsWithErrors;
		/// <summary>
		/// Created once and handed to the handlers of every run and retry pass, so its entries are
		/// never reset.
		/// </summary>
		Dictionary<int, HashSet<int>> loadfileLineErrorColumns = new Dictionary<int, HashSet<int>>();
		/// <summary>
		/// Keyed by one-based loadfile line number (table line id + 1) and recreated by each
		/// runThreads call.
		/// </summary>
		Dictionary<int, DataRow> retriableRows;
		/// <summary>
		/// The rows retried in the previous retry pass, compared against the current ones to spot
		/// rows that keep failing the same way.
		/// </summary>
		Dictionary<int, DataRow> previousRetriableRows = new Dictionary<int, DataRow>();

		/// <summary>
		/// Parallel to dataTables: handler i owns table i and the matching list of loadfile line
		/// ids.
		/// </summary>
		EventHandler[] eventHandlers;
		DataTable[] dataTables;

		// Default concordance default quotes
		const String concordanceQuotes = "\u00fe";// Decimal: 254, http://www.fileformat.info/info/unicode/char/00fe/index.htm
		// Default concordance delimiters
		const String concordanceDelimiter = "\u0014";// Decimal: 20, http://www.fileformat.info/info/unicode/char/0014/index.htm

		static void Main(string[] args)
		{
			// All work happens in the constructor, which ends the process with Environment.Exit.
			new Program(args);
		}

		/// <summary>
		/// Scans the subkeys of HKLM SOFTWARE\Classes\Installer\Dependencies, skips names
		/// containing "dotnet" or "microsoft" (any case), and returns true on the first DisplayName
		/// matching "C++ &lt;version&gt;" followed later by "(&lt;platform&gt;)"; for version
		/// "2015" and platform "x64", a name containing "C++ 2015" and later "(x64)" matches.
		/// Returns false if the key is absent.
		/// </summary>
		bool IsVCRedistributableInstalled(string version, string platform)
		{
			string regPathUninstall = @"SOFTWARE\Classes\Installer\Dependencies";
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(regPathUninstall))
			{
				if (key == null) return false;
				foreach (var subKeyName in key.GetSubKeyNames().Where(n => !n.ToLower().Contains("dotnet") && !n.ToLower().Contains("microsoft")))
				{
					using (RegistryKey subKey = Registry.LocalMachine.OpenSubKey(regPathUninstall + @"\" + subKeyName))
					{
						var displayName = subKey.GetValue("DisplayName")?.ToString();
						if (string.IsNullOrEmpty(displayName))
						{
							continue;
						}

						// version and platform are inserted into the pattern without escaping, so
						// they are read as regex text.
						if (Regex.IsMatch(displayName, "C\\+\\+ " + version + ".*\\(" + platform + "\\)"))
						{
							return true;
						}
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Printed when no arguments are given; the argument order matches parseArguments.
		/// </summary>
		void WriteUsage()
		{
			Console.WriteLine("usage: RelativityClient import|imageImport <URL> <userName> <password> <mapping.json>|none <settings.json>|none <loadfile.dat>|<overlay.csv>|<loadfile.opt> <workspaceId> <folderId>|<identifierFieldId> [<threadCount>] [<threadTimeoutSec>] [<threadRetries>] [<patchInvalidFieldEntries>|<stripSuffixFromFirstPage>]");
			Console.WriteLine("example:");
			Console.WriteLine("\tRelativityClient import https://demo.relativity.com/relativitywebapi jsmith@example.com Secret1234 C:\\demo\\mapping.json C:\\demo\\settings.json C:\\demo\\loadfile.dat 10000051 29100007 4 true");
			Console.WriteLine("\tRelativityClient import https://demo.relativity.com/relativitywebapi jsmith@example.com Secret1234 none C:\\demo\\settings.json C:\\demo\\overlay.csv 10000051 0 false");
			Console.WriteLine("\tRelativityClient imageImport https://demo.relativity.com/relativitywebapi jsmith@example.com Secret1234 none none C:\\demo\\loadfile.opt 10000051 1003667 true");
			Console.WriteLine();
		}

		/// <summary>
		/// Nine positional arguments are required (indexes 0 to 8); indexes 9 to 12 are optional
		/// with defaults of 1 thread, 3600 seconds, 3 retries and true. Too few required arguments
		/// or a non-numeric id makes the indexing or parsing throw.
		/// </summary>
		void parseArguments(string[] args)
		{
			// The parse ignores case, so "imageImport" selects ImageImport.
			action = (Action)Enum.Parse(typeof(Action), args[0], true);
			url = args[1];
			username = args[2];
			password = args[3];
			try
			{
				// Tries to treat the argument as DPAPI data protected for the current user; if
				// that throws, the argument is kept as plain text.
				password = Security.Unprotect(password, "", System.Security.Cryptography.DataProtectionScope.CurrentUser);
			}
			catch
			{
				Console.WriteLine("Password is not DPAPI protected");
			}
			if (username.Equals("none"))
			{
				authMethod = AuthMethod.BearerToken;
			}
			else
			{
				authMethod = AuthMethod.Password;
			}
			string mappingFile = args[4];
			if (!mappingFile.Equals("none"))
			{
				mappingFileInfo = new ZlpFileInfo(mappingFile);
			}
			string settingsFile = args[5];
			if (!settingsFile.Equals("none"))
			{
				settingsFileInfo = new ZlpFileInfo(settingsFile);
			}
			string loadFile = args[6];
			loadfileFileInfo = new ZlpFileInfo(loadFile);
			// One millisecond timestamp is shared by the report, lines and retry report names, so
			// one invocation's files group together.
			timestamp = DateTime.Now.ToString("yyyyMMddHHmmssfff");
			// For D:\in\load.dat this gives D:\in\load_ErrorReport_<timestamp>.csv next to the
			// load file; the lines file below keeps the load file's own extension.
			loadfileErrorReportFileInfo = new ZlpFileInfo(loadfileFileInfo.Directory.FullName + @"\" + loadfileFileInfo.NameWithoutExtension + "_ErrorReport_" + timestamp + ".csv");
			loadfileErrorLinesFileInfo = new ZlpFileInfo(loadfileFileInfo.Directory.FullName + @"\" + loadfileFileInfo.NameWithoutExtension + "_ErrorLines_" + timestamp + loadfileFileInfo.Extension);
			workspaceId = int.Parse(args[7]);
			folderId = int.Parse(args[8]);
			threadCount = 1;
			if (args.Length >= 10)
			{
				threadCount = int.Parse(args[9]);
			}
			threadTimeoutSec = 3600;
			if (args.Length >= 11)
			{
				threadTimeoutSec = int.Parse(args[10]);
			}
			threadRetries = 3;
			if (args.Length >= 12)
			{
				threadRetries = int.Parse(args[11]);
			}
			patchInvalidFieldEntries = true;
			if (args.Length >= 13)
			{
				// For image import this flag also enables stripping the page suffix from a
				// document's first Bates number.
				patchInvalidFieldEntries = bool.Parse(args[12]);
			}
			Console.WriteLine("action: " + action);
			Console.WriteLine("workspaceId: " + workspaceId);
			Console.WriteLine("folderId: " + folderId);
			Console.WriteLine("threadCount: " + threadCount);
			Console.WriteLine("threadTimeoutSec: " + threadTimeoutSec);
			Console.WriteLine("threadRetries: " + threadRetries);
			Console.WriteLine("patchInvalidFieldEntries: " + patchInvalidFieldEntries);
			Console.WriteLine("loadfileErrorReportFile: " + loadfileErrorReportFileInfo.FullName);
			Console.WriteLine("loadfileErrorLinesFile: " + loadfileErrorLinesFileInfo.FullName);
		}

		/// <summary>
		/// Runs the whole import; the steps depend on order, since tables must exist before
		/// runThreads and mapping must be filled before any thread calls AssignSettings.
		/// </summary>
		public Program(string[] args)
		{
			// enable LongPaths support for .NET 4.6.2+
			AppContext.SetSwitch("Switch.System.IO.UseLegacyPathHandling", false);
			// Set first, before any path is handled, so that the long-path switches are in force
			// when System.IO reads them.
			AppContext.SetSwitch("Switch.System.IO.BlockLongPaths", false);

			// check for pre-requisits
			if (!IsVCRedistributableInstalled("2015", "x64") || !IsVCRedistributableInstalled("2015", "x86"))
			{
				// The "2015" names are checked first and the "v14" names only as a fallback; a
				// miss just prints an error and execution continues.
				if (!IsVCRedistributableInstalled("v14", "x64") || !IsVCRedistributableInstalled("v14", "x86"))
				{
					Console.Error.WriteLine("Required Visual C++ Redistributables not found. Download and install BOTH the x86 and x64 versions of the Microsoft Visual C++ Redistributable v14 from https://learn.microsoft.com/en-us/cpp/windows/latest-supported-vc-redist?view=msvc-170#latest-supported-redistributable-version");
				}
			}

			if (args.Length == 0)
			{
				WriteUsage();
				return;
			}
			parseArguments(args);

			// Saved before the load file is reopened through a mapped drive, because row paths are
			// rewritten relative to this UNC folder.
			originalLoadFileInfoDirectory = loadfileFileInfo.Directory;

			try
			{
				if (loadfileFileInfo.FullName.StartsWith(@"\\"))
				{
					MapDriveToPath(loadfileFileInfo.Directory.FullName);
					if (mappedDriveLetter != null)
					{
						// After mapping, the load file is read through the drive root, e.g. "Z:\"
						// plus its name.
						loadfileFileInfo = new ZlpFileInfo(mappedDriveLetter + loadfileFileInfo.Name);
					}
				}

				if (mappingFileInfo != null)
				{
					// Without a mapping file, loadfileToTables builds one from the header names.
					mapping = (Mapping)JsonConvert.DeserializeObject(mappingFileInfo.ReadAllText(), typeof(Mapping));
				}

				if (settingsFileInfo != null)
				{
					settings = (Settings)JsonConvert.DeserializeObject(settingsFileInfo.ReadAllText(), typeof(Settings));
				}

				if (action == Action.Import)
				{
					loadfileToTables(loadfileFileInfo, threadCount);
				}
				else if (action == Action.ImageImport)
				{
					imageLoadfileToTables(loadfileFileInfo, threadCount);
				}

				try
				{
					// One writer is shared by all handler threads; if it cannot be opened it stays
					// null and only a warning is printed.
					loadfileErrorReportTextWriter = new StreamWriter(loadfileErrorReportFileInfo.OpenCreate());
					loadfileErrorReportTextWriter.WriteLine("Line Number,Message,Identifier");
				}
				catch (Exception e)
				{
					Console.WriteLine("WARNING: Cannot write loadfile error report, " + e.Message);
				}

				runThreads();
				writeErrorFiles();
				if (patchInvalidFieldEntries)
				{
					// Retry passes run only when patchInvalidFieldEntries is true.
					handleRetriableErrors(1);
				}
			}
			finally
			{
				// Runs even if importing throws, so a drive mapped above is released.
				if (!string.IsNullOrEmpty(mappedDriveLetter))
				{
					UnmapDrive(mappedDriveLetter);
				}
			}
			// Exits with whatever Environment.ExitCode holds at this point.
			Environment.Exit(Environment.ExitCode);
		}

		/// <summary>
		/// Starts one thread per non-empty table, then repeats for threadRetries more runs,
		/// restarting only tables whose handler reported a fatal error; default 3 retries means 4
		/// runs. Each run waits until every thread has ended.
		/// </summary>
		void runThreads()
		{
			// Fresh collections per call, so each pass (first or retry) gathers only its own
			// errors.
			retriableRows = new Dictionary<int, DataRow>();
			loadfileLineIdsWithErrors = new HashSet<int>();
			int threadId = 1;

			foreach (EventHandler ev in eventHandlers)
			{
				ev.retriableRows = retriableRows;
				ev.loadfileErrorReportTextWriter = loadfileErrorReportTextWriter;
				ev.threadId = threadId;
				ev.loadfileLineIdsWithErrors = loadfileLineIdsWithErrors;
				ev.loadfileLineErrorColumns = loadfileLineErrorColumns;
				threadId++;
			}

			for (int run = 0; run <= threadRetries; run++)
			{
				foreach (EventHandler ev in eventHandlers)
				{
					// A fatal report left by the previous run is printed as non-final and cleared
					// before restarting.
					if (ev.fatalJobReport != null)
					{
						ev.PrintFatalException(false);
						ev.fatalJobReport = null;
					}
				}

				Console.WriteLine("Started run " + (run + 1) + " of " + (threadRetries + 1));
				bool startedProcessingNewTable = false;
				foreach (EventHandler ev in eventHandlers)
				{
					if (ev.dataTable.Rows.Count > 0)
					{
						// Run 0 starts every non-empty table; later runs restart only tables
						// flagged with a fatal error.
						if (run == 0 || ev.fatalErrorEncountered)
						{
							foreach (int loadfileLineId in ev.tableLineIdToLoadfileLineId)
							{
								// Drops this table's lines from retriableRows before re-importing
								// them, converting the 0-based table line id to the one-based key.
								ev.retriableRows.Remove(loadfileLineId + 1);
							}

							Console.WriteLine("[thread " + ev.threadId + "] initializing");
							Thread thread;
							if (action == Action.Import)
							{
								thread = new Thread(runImportJob);
							}
							else if (action == Action.ImageImport)
							{
								thread = new Thread(runImageImportJob);
							}
							else
							{
								throw new Exception("Unexpected action " + action + ". Allowed actions are import and imageImport");
							}
							// The inactivity timeout is measured from this start time.
							ev.lastProgressDate = DateTime.Now;
							ev.thread = thread;
							threadId++;
							ev.thread.Start(ev);
							startedProcessingNewTable = true;
						}
						else
						{
							Console.WriteLine("[thread " + threadId + "] skipping import, there are no rows to load");
						}
					}
					else
					{
						Console.WriteLine("[thread " + threadId + "] skipping import, there are no rows to load");
					}
				}
				// Watchdog: polls once per second; a live thread whose last progress is older than
				// threadTimeoutSec (e.g. 3601 s against 3600) is aborted.
				bool anyThreadAlive = true;
				while (anyThreadAlive)
				{
					anyThreadAlive = false;
					foreach (EventHandler ev in eventHandlers)
					{
						if (ev.thread != null && ev.thread.IsAlive)
						{
							anyThreadAlive = true;
							TimeSpan inactiveTimeSpan = DateTime.Now.Subtract(ev.lastProgressDate);
							if (inactiveTimeSpan.TotalSeconds > threadTimeoutSec)
							{
								Console.Error.WriteLine("[thread " + ev.threadId + "] No progress was detected in the past " + threadTimeoutSec + " seconds. Aborting thread ...");
								ev.Abort();
							}
						}
					}
					Thread.Sleep(threadCheckIntervalSec * 1000);
				}
				if (!startedProcessingNewTable)
				{
					Console.WriteLine("No further runs required");
				}
			}
			// After all runs, fatal reports still present are printed as final, and aborted
			// threads are reported as fatal errors.
			foreach (EventHandler ev in eventHandlers)
			{
				if (ev.fatalJobReport != null)
				{
					ev.PrintFatalException(true);
				}

				if (ev.threadAborted)
				{
					Console.Error.WriteLine("fatal error: [thread " + ev.threadId + "] did not make any progress in the past " + threadTimeoutSec + " seconds. Thread aborted.");
				}
			}
		}

		/// <summary>
		/// Picks drive letters from Z down to A; a letter whose root does not exist is tried with
		/// "net use &lt;drive&gt; \"path\" /persistent:no", and exit code 0 stores it in
		/// mappedDriveLetter. A non-zero exit moves on to the next letter; any exception abandons
		/// mapping.
		/// </summary>
		void MapDriveToPath(string path)
		{
			// A double quote would break the quoted path in the net use arguments, so such paths
			// are not mapped.
			if (path.Contains("\""))
			{
				Console.WriteLine("Failed to map a network drive to path \"" + path + "\". The path contains invalid characters. Proceeding without drive mapping.");
				return;
			}
			// Find an available drive letter which can be used to map the path to
			for (char letter = 'Z'; letter >= 'A'; letter--)
			{
				string drive = letter + ":";
				try
				{
					if (!Directory.Exists(drive))
					{
						var startInfo = new System.Diagnostics.ProcessStartInfo
						{
							FileName = "net",
							Arguments = "use " + drive + " \"" + path + "\" /persistent:no",
							UseShellExecute = false,
							RedirectStandardOutput = true,
							CreateNoWindow = true
						};

						var proc = System.Diagnostics.Process.Start(startInfo);
						proc.WaitForExit();

						// Here we check for a successful exit
						if (proc.ExitCode == 0)
						{
							mappedDriveLetter = drive + @"\";

							Console.WriteLine("Mapped path \"" + path + "\" to drive letter " + drive);
							return;
						}
					}
				}
				catch (Exception e)
				{
					Console.WriteLine("Failed to map a network drive to path \"" + path + "\". Encountered exception: " + e.Message + ". Proceeding without drive mapping.");
					return;
				}
			}
			// Fallback. This should only happen if the loop to find a drive letter doesn't find an available one
			if (mappedDriveLetter == null)
			{
				Console.WriteLine("Failed to map a network drive to path \"" + path + "\". No available drive letters. Proceeding without drive mapping.");
			}
		}

		/// <summary>
		/// Strips the trailing backslash, turning "Z:\" into "Z:", then runs "net use Z: /delete
		/// /yes"; exceptions only print a warning.
		/// </summary>
		void UnmapDrive(string drive)
		{
			try
			{
				var startInfo = new System.Diagnostics.ProcessStartInfo
				{
					FileName = "net",
					Arguments = "use " + drive.TrimEnd(new char[] { '\\' }) + " /delete /yes",
					UseShellExecute = false,
					RedirectStandardOutput = true,
					CreateNoWindow = true
				};

				var proc = System.Diagnostics.Process.Start(startInfo);
				proc.WaitForExit();
				Console.WriteLine("Successfully unmapped drive " + drive);
			}
			catch (Exception e)
			{
				Console.WriteLine("WARNING: Failed to unmap drive " + drive + ". Encountered exception: " + e.Message + ". You may need to manually unmap the drive.");
			}
		}

		/// <summary>
		/// Two nulls are equal and one null is not; otherwise rows of different width differ, and
		/// the first column whose values differ under the object != operator makes the result
		/// false.
		/// </summary>
		bool dataRowsEqual(DataRow d1, DataRow d2)
		{
			if (d1 == null && d2 == null)
			{
				return true;
			}

			if (d1 == null || d2 == null)
			{
				return false;
			}

			if (d1.ItemArray.Length != d2.ItemArray.Length)
			{
				return false;
			}

			for (int i = 0; i < d1.ItemArray.Length; i++)
			{
				if (d1[i] != d2[i])
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Re-imports the rows left in retriableRows on a single thread, with a report named
		/// "_ErrorReport_Retry&lt;run&gt;_&lt;timestamp&gt;.csv", then calls itself with run + 1.
		/// It stops when a pass leaves no retriable rows or after pass 10.
		/// </summary>
		void handleRetriableErrors(int run)
		{
			loadfileErrorReportFileInfo = new ZlpFileInfo(loadfileFileInfo.Directory.FullName + @"\" + loadfileFileInfo.NameWithoutExtension + "_ErrorReport_Retry" + run + "_" + timestamp + ".csv");
			loadfileErrorLinesFileInfo = null; // Don't bother writing retriable error lines that are retried

			Console.WriteLine("Handling retriable errors run " + run);
			int retriableRowsCount = retriableRows.Count;
			if (retriableRowsCount > 0)
			{
				Console.Error.WriteLine("Detected " + retriableRowsCount + " items(s) with retriable upload errors. Retrying... (attempt " + run + ")");
				threadCount = 1;
				eventHandlers = new EventHandler[1];
				eventHandlers[0] = new EventHandler();
				DataTable dataTable = new DataTable();
				// Every thread's table has the same columns, so table 0 gives the column names and
				// types for the retry table.
				foreach (DataColumn column in dataTables[0].Columns)
				{
					dataTable.Columns.Add(column.ColumnName, column.DataType);
				}
				eventHandlers[0].tableLineIdToLoadfileLineId = new List<int>();
				foreach (int lineId in retriableRows.Keys)
				{
					DataRow retriableRow = dataTable.NewRow();
					DataRow originalRow = retriableRows[lineId];

					// Check if the row is the same as last time, if it is then retrying this row to resolve upload errors will not help
					if (previousRetriableRows.ContainsKey(lineId))
					{
						DataRow previousRow = previousRetriableRows[lineId];
						if (dataRowsEqual(originalRow, previousRow))
						{
							Console.WriteLine("Warning, cannot resolve issue with line " + lineId);
							continue;
						}
					}

					for (int j = 0; j < dataTable.Columns.Count; j++)
					{
						retriableRow.SetField(j, originalRow[j]);
					}
					dataTable.Rows.Add(retriableRow);
					// Stores lineId - 1 so runThreads' +1 conversion gives back the same one-based
					// key.
					eventHandlers[0].tableLineIdToLoadfileLineId.Add(lineId - 1);
				}
				eventHandlers[0].dataTable = dataTable;
				// Replaced so a further pass copies columns from the current table.
				dataTables[0] = dataTable;
				try
				{
					loadfileErrorReportTextWriter = new StreamWriter(loadfileErrorReportFileInfo.OpenCreate());
					loadfileErrorReportTextWriter.WriteLine("Line Number,Message,Identifier");
				}
				catch (Exception e)
				{
					Console.WriteLine("WARNING: Cannot write loadfile error report, " + e.Message);
				}
				// Saved before runThreads, because runThreads replaces retriableRows with a new
				// dictionary.
				previousRetriableRows = retriableRows;
				runThreads();
				writeErrorFiles();

				if (run >= 10)
				{
					Console.Error.WriteLine("Giving up upload after retry attempt " + run);
					return;
				}
				handleRetriableErrors(run + 1);
			}
		}

		/// <summary>
		/// Thread entry for image import; the argument is the EventHandler owning the table. A new
		/// ImportAPI is built per thread, the handler's callbacks are attached, and Execute blocks
		/// until the job ends.
		/// </summary>
		void runImageImportJob(object o)
		{
			EventHandler eventHandler = (EventHandler)o;
			DataTable myDataTable = eventHandler.dataTable;
			ImportAPI iapi;
			if (authMethod.Equals(AuthMethod.Password))
			{
				Console.Out.WriteLine("Creating ImportAPI with Username/Password");
				iapi = new ImportAPI(username, password, url);
			}
			else if (authMethod.Equals(AuthMethod.BearerToken))
			{
				Console.Out.WriteLine("Creating ImportAPI with Bearer Token");
				// With bearer-token auth the password field holds the token.
				iapi = ImportAPI.CreateByBearerToken(url, password);
			}
			else
				throw new ArgumentException($"Unexpected AuthMethod {authMethod}");

			var importJob = iapi.NewImageImportJob();
			// The image job takes the DataTable itself, while the native job below is given a
			// DataReader over it.
			importJob.SourceData.SourceData = myDataTable;
			AssignSettings(importJob, eventHandler.threadId);
			importJob.OnMessage += new kCura.Relativity.DataReaderClient.ImageImportBulkArtifactJob.OnMessageEventHandler(eventHandler.ImportJobOnMessage);
			importJob.OnError += new kCura.Relativity.DataReaderClient.ImageImportBulkArtifactJob.OnErrorEventHandler(eventHandler.ImportJobOnError);
			importJob.OnFatalException += new kCura.Relativity.DataReaderClient.IImportNotifier.OnFatalExceptionEventHandler(eventHandler.ImportJobOnFatalException);
			// The flags are reset before Execute so that runThreads sees only this attempt's
			// outcome.
			eventHandler.fatalJobReport = null;
			eventHandler.fatalErrorEncountered = false;
			eventHandler.threadAborted = false;
			Console.WriteLine("[thread " + eventHandler.threadId + "] starting");
			importJob.Execute();
			Console.WriteLine("[thread " + eventHandler.threadId + "] finished");
		}

		/// <summary>
		/// Thread entry for native document import; it builds the client and attaches the callbacks
		/// the same way as runImageImportJob.
		/// </summary>
		void runImportJob(object o)
		{
			EventHandler eventHandler = (EventHandler)o;
			DataTable myDataTable = eventHandler.dataTable;
			ImportAPI iapi;
			if (authMethod.Equals(AuthMethod.Password))
			{
				Console.Out.WriteLine("Creating ImportAPI with Username/Password");
				iapi = new ImportAPI(username, password, url);
			}
			else if (authMethod.Equals(AuthMethod.BearerToken))
			{
				Console.Out.WriteLine("Creating ImportAPI with Bearer Token");
				iapi = ImportAPI.CreateByBearerToken(url, password);
			}
			else
				throw new ArgumentException($"Unexpected AuthMethod {authMethod}");

			var importJob = iapi.NewNativeDocumentImportJob();
			importJob.SourceData.SourceData = myDataTable.CreateDataReader();
			AssignSettings(importJob, eventHandler.threadId);
			importJob.OnMessage += new kCura.Relativity.DataReaderClient.ImportBulkArtifactJob.OnMessageEventHandler(eventHandler.ImportJobOnMessage);
			importJob.OnError += new kCura.Relativity.DataReaderClient.ImportBulkArtifactJob.OnErrorEventHandler(eventHandler.ImportJobOnError);
			importJob.OnFatalException += new kCura.Relativity.DataReaderClient.IImportNotifier.OnFatalExceptionEventHandler(eventHandler.ImportJobOnFatalException);
			eventHandler.fatalJobReport = null;
			eventHandler.fatalErrorEncountered = false;
			eventHandler.threadAborted = false;
			Console.WriteLine("[thread " + eventHandler.threadId + "] starting");
			importJob.Execute();
			Console.WriteLine("[thread " + eventHandler.threadId + "] finished");
		}

		void writeErrorFiles()
		{
			if (loadfileErrorReportTextWriter != null)
			{
				loadfileErrorReportTextWriter.Close();
				if (loadfileLineIdsWithErrors.Count == 0)
				{
					// Only reached when the writer was opened; a report that failed to open is
					// never deleted.
					loadfileErrorReportFileInfo.Delete();
				}
			}

			if (loadfileLineIdsWithErrors.Count > 0 && loadfileErrorLinesFileInfo != null)
			{
				try
				{
					int lineNumber = action == Action.ImageImport ? 1 : 0; // an .opt has no header line
					using (StreamWriter sw = new StreamWriter(loadfileErrorLinesFileInfo.OpenCreate()))
					{
						using (StreamReader sr = new StreamReader(loadfileFileInfo.OpenRead()))
						{
							while (!sr.EndOfStream)
							{
								string line = sr.ReadLine();
								if (lineNumber == 0 || loadfileLineIdsWithErrors.Contains(lineNumber))
								{
									sw.WriteLine(line);
								}
								lineNumber++;
							}
						}
					}
				}
				catch (Exception e)
				{
					Console.WriteLine("WARNING: Cannot write loadfile error report, " + e.Message);
				}
			}
		}

		/// <summary>
		/// The column names Bates, Doc and File match the columns built by imageLoadfileToTables.
		/// Mode is always Overlay with folderId as the identity field id; MaximumErrorCount is set
		/// to int.MaxValue - 1.
		/// </summary>
		void AssignSettings(kCura.Relativity.DataReaderClient.ImageImportBulkArtifactJob importJob, int threadId)
		{
			importJob.Settings.BatesNumberField = "Bates";
			importJob.Settings.DocumentIdentifierField = "Doc";
			importJob.Settings.FileLocationField = "File";
			importJob.Settings.CopyFilesToDocumentRepository = true;
			importJob.Settings.CaseArtifactId = workspaceId;
			if (folderId > 0)
			{
				importJob.Settings.DestinationFolderArtifactID = folderId;
			}
			importJob.Settings.ExtractedTextFieldContainsFilePath = false;
			importJob.Settings.MaximumErrorCount = int.MaxValue - 1;
			importJob.Settings.NativeFileCopyMode = kCura.Relativity.DataReaderClient.NativeFileCopyModeEnum.CopyFiles;
			importJob.Settings.OverwriteMode = kCura.Relativity.DataReaderClient.OverwriteModeEnum.Overlay;
			importJob.Settings.IdentityFieldId = folderId;
			importJob.Settings.RelativityUsername = username;
			importJob.Settings.RelativityPassword = password;
			importJob.Settings.SendEmailOnLoadCompletion = false;
			importJob.Settings.WebServiceURL = url;
		}

		/// <summary>
		/// Applies the values from the settings JSON, or the Settings defaults when none was given.
		/// mapping must already be filled, which loadfileToTables ensures before any thread starts.
		/// </summary>
		void AssignSettings(kCura.Relativity.DataReaderClient.ImportBulkArtifactJob importJob, int threadId)
		{
			importJob.Settings.ArtifactTypeId = 10;
			importJob.Settings.CaseArtifactId = workspaceId;
			if (folderId > 0)
			{
				importJob.Settings.DestinationFolderArtifactID = folderId;
			}
			importJob.Settings.ExtractedTextEncoding = System.Text.Encoding.UTF8;
			importJob.Settings.ExtractedTextFieldContainsFilePath = settings.TextFieldIsFilePath;
			importJob.Settings.MaximumErrorCount = int.MaxValue - 1;
			importJob.Settings.NativeFileCopyMode = settings.NativeCopyMode;
			importJob.Settings.OverwriteMode = settings.OverwriteMode;
			importJob.Settings.RelativityUsername = username;
			importJob.Settings.RelativityPassword = password;
			importJob.Settings.SendEmailOnLoadCompletion = settings.SendEmailOnCompletion;
			importJob.Settings.WebServiceURL = url;
			bool isIdentifierAssigned = false;
			foreach (Field field in mapping.FieldList)
			{
				// Only the first field flagged as identifier is used; any later flags are ignored.
				// Its field id becomes the identity field only in Overlay mode and when positive.
				if (!isIdentifierAssigned)
				{
					if (field.identifier)
					{
						if (settings.OverwriteMode == kCura.Relativity.DataReaderClient.OverwriteModeEnum.Overlay && field.fieldId > 0)
						{
							importJob.Settings.IdentityFieldId = field.fieldId;
							Console.WriteLine("[thread " + threadId + "] setting Overlay identity field id: " + field.fieldId);
						}
						importJob.Settings.SelectedIdentifierFieldName = field.workspaceColumn;
						isIdentifierAssigned = true;
						Console.WriteLine("[thread " + threadId + "] setting identifier field: " + field.loadfileColumn);
					}
				}
				if ("Parent Folder Identifier".Equals(field.workspaceColumn))
				{
					importJob.Settings.FolderPathSourceFieldName = field.workspaceColumn;
				}
				else if ("File".Equals(field.workspaceColumn))
				{
					// Native paths are only wired up when the copy mode imports native files.
					if (importJob.Settings.NativeFileCopyMode != kCura.Relativity.DataReaderClient.NativeFileCopyModeEnum.DoNotImportNativeFiles)
					{
						importJob.Settings.NativeFilePathSourceFieldName = field.workspaceColumn;
					}
				}
			}
		}

		/// <summary>
		/// Parses the .opt as quoted CSV into three columns (Bates, Doc, File), one table per
		/// thread, keeping every page of a document in one table. Each record needs at least seven
		/// fields; fields 1, 4, 5 and 6 are read but not stored.
		/// </summary>
		void imageLoadfileToTables(ZlpFileInfo loadfileFileInfo, int threadCount)
		{
			eventHandlers = new EventHandler[threadCount];
			dataTables = new DataTable[threadCount];
			for (int i = 0; i < threadCount; i++)
			{
				eventHandlers[i] = new EventHandler();
				dataTables[i] = new DataTable();
				eventHandlers[i].dataTable = dataTables[i];
				eventHandlers[i].tableLineIdToLoadfileLineId = new List<int>();
			}
			int loadfileLineCount = 0;
			using (TextFieldParser parser = new TextFieldParser(loadfileFileInfo.OpenRead()))
			{
				Console.WriteLine("Parsing opticon file as CSV");
				parser.SetDelimiters(",");
				parser.HasFieldsEnclosedInQuotes = true;
				for (int i = 0; i < threadCount; i++)
				{
					dataTables[i].Columns.Add("Bates", typeof(string));
					dataTables[i].Columns.Add("Doc", typeof(string));
					dataTables[i].Columns.Add("File", typeof(string));
				}
				int nextThreadIndex = -1;
				string prevPageDocumentIdentifier = "";
				while (!parser.EndOfData)
				{
					string[] fields = parser.ReadFields();

					string batesNumber = fields[0];
					string volume = fields[1];
					string filePath = fields[2];
					if (filePath.Length > 0)
					{
						ZlpFileInfo path = new ZlpFileInfo(filePath);
						// With a mapped drive and a UNC origin, rooted paths under the original
						// folder and relative paths are rewritten onto the drive letter; otherwise
						// relative paths are made absolute against the load file's folder.
						if (mappedDriveLetter != null && originalLoadFileInfoDirectory.ToString().StartsWith(@"\\"))
						{
							if ((Path.IsPathRooted(filePath) && path.Directory.ToString().StartsWith(originalLoadFileInfoDirectory.ToString())) || !Path.IsPathRooted(filePath))
							{
								string relativePath = path.MakeRelativeTo(originalLoadFileInfoDirectory);
								filePath = mappedDriveLetter + @"\" + relativePath;
							}
						}
						else if (!Path.IsPathRooted(filePath))
						{
							filePath = path.MakeAbsoluteTo(loadfileFileInfo.Directory).ToString();
						}
					}
					string isNewDocument = fields[3];
					string documentIdentifier;
					string nativeFileHash = fields[4];
					string documentHash = fields[5];
					string pageCount = fields[6];

					// A "Y" flag (any case) starts a new document whose id is its Bates number;
					// other rows are pages of the last document, or get an empty id if no document
					// has started yet.
					if (isNewDocument.ToLower() == "y")
					{
						documentIdentifier = batesNumber;
						if (patchInvalidFieldEntries)
						{
							// This is a workaround for an issue where the load file format is inconsistent with the document structure
							// Before: ABC00001_001|ABC00001|ABC00001_002|ABC00001
							// After:  ABC00001|ABC00001|ABC00001_002|ABC00001
							int firstPageSuffixIndex = documentIdentifier.LastIndexOf('_');
							// Example: "ABC00001_001" becomes "ABC00001" for both id and Bates; an
							// underscore at index 0 or none leaves the value as is.
							if (firstPageSuffixIndex > 0)
							{
								documentIdentifier = documentIdentifier.Substring(0, firstPageSuffixIndex);
								batesNumber = documentIdentifier;
							}
						}
						prevPageDocumentIdentifier = documentIdentifier;
						// next document must be loaded into the next thread data table, so ensure it will be the smallest data table
						nextThreadIndex = -1;
					}
					else
					{
						// treat this as a page of the previous document. documentIdentifier is inferred from the previous value
						documentIdentifier = prevPageDocumentIdentifier;
					}

					// A new document picks the table with the fewest rows (the lowest index on
					// ties, e.g. counts 5,3,3 give index 1); its pages then reuse that index until
					// the next "Y".
					if (nextThreadIndex == -1)
					{
						// use the smallest data table as the thread index
						int minThreadIndex = -1;
						int minRowCount = -1;
						for (int i = 0; i < threadCount; i++)
						{
							if (minThreadIndex == -1)
							{
								minThreadIndex = i;
								minRowCount = dataTables[i].Rows.Count;
							}
							else
							{
								int rowCount = dataTables[i].Rows.Count;
								if (rowCount < minRowCount)
								{
									minThreadIndex = i;
									minRowCount = rowCount;
								}
							}
						}
						nextThreadIndex = minThreadIndex;
					}
					DataTable dataTable = dataTables[nextThreadIndex];
					EventHandler eventHandler = eventHandlers[nextThreadIndex];

					DataRow newDataRow = dataTable.NewRow();
					newDataRow.SetField<string>(0, batesNumber);
					newDataRow.SetField<string>(1, documentIdentifier);
					newDataRow.SetField<string>(2, filePath);
					dataTable.Rows.Add(newDataRow);
					// Records the 0-based record number so errors can be traced back to the load
					// file.
					eventHandler.tableLineIdToLoadfileLineId.Add(loadfileLineCount);
					loadfileLineCount++;
				}
			}
			Console.WriteLine("Loadfile records count: " + loadfileLineCount);
		}

		/// <summary>
		/// Reads the header, builds or checks the column mapping, then copies each data line into
		/// the tables in round-robin order, rewriting File and Extracted Text paths the same way as
		/// image import.
		/// </summary>
		void loadfileToTables(ZlpFileInfo loadfileFileInfo, int threadCount)
		{
			eventHandlers = new EventHandler[threadCount];
			dataTables = new DataTable[threadCount];
			for (int i = 0; i < threadCount; i++)
			{
				eventHandlers[i] = new EventHandler();
				dataTables[i] = new DataTable();
				eventHandlers[i].dataTable = dataTables[i];
				eventHandlers[i].tableLineIdToLoadfileLineId = new List<int>();
			}
			Dictionary<string, int> columnMap = new Dictionary<string, int>();
			int fileColumn = -1;
			int extractedTextColumn = -1;
			int loadfileLineCount = 0;
			using (TextFieldParser parser = new TextFieldParser(loadfileFileInfo.OpenRead()))
			{
				string quote;
				if (loadfileFileInfo.Extension.ToLower().Equals(".csv"))
				{
					Console.WriteLine("Parsing loadfile as CSV");
					quote = concordanceQuotes;
					parser.SetDelimiters(",");
					parser.HasFieldsEnclosedInQuotes = true;
				}
				else
				{
					Console.WriteLine("Parsing loadfile as Concordance");
					quote = concordanceQuotes;
					parser.SetDelimiters(concordanceDelimiter);
					parser.HasFieldsEnclosedInQuotes = false;
				}
				// Read fields
				string[] header = parser.ReadFields();
				int columnIndex = 0;
				foreach (string field in header)
				{
					string key;
					if (parser.HasFieldsEnclosedInQuotes)
					{
						key = field;
					}
					else
					{
						key = field.Replace(quote, "");
					}
					// For duplicate header names the first index is kept and an error is printed.
					if (!columnMap.ContainsKey(key))
					{
						columnMap.Add(key, columnIndex);
					}
					else
					{
						Console.Error.WriteLine("Column " + key + " apprears multiple times in the loadfile");
					}
					columnIndex++;
				}

				Dictionary<int, HashSet<int>> loadfileColumnLookup = new Dictionary<int, HashSet<int>>(); // key is loadfile file index, value is a list of mapping file indexes
				int currentIndex = 0;
				// Automatic mapping: ITEMPATH becomes File, TEXTPATH becomes Extracted Text, and
				// DocID-like names (any case) become DocID and the identifier; with none of them,
				// the first column is the identifier.
				if (mapping == null)
				{
					// if we have no mapping file provided, then map using same column names
					mapping = new Mapping();
					mapping.FieldList = new List<Field>();
					bool identifierAssigned = false;
					columnIndex = 0;
					foreach (string field in header)
					{
						string key;
						if (parser.HasFieldsEnclosedInQuotes)
						{
							key = field;
						}
						else
						{
							key = field.Replace(quote, "");
						}

						Field f = new Field();
						f.loadfileColumn = key;
						string transformedKey = key;
						if ("ITEMPATH".Equals(transformedKey))
						{
							transformedKey = "File";
						}
						if ("TEXTPATH".Equals(transformedKey))
						{
							transformedKey = "Extracted Text";
						}
						if ("DocID".ToLower().Equals(transformedKey.ToLower()) || "Document IDs".ToLower().Equals(transformedKey.ToLower()) || "DocumentIDs".ToLower().Equals(transformedKey.ToLower()) || "Item DocIDs".ToLower().Equals(transformedKey.ToLower()) || "Item DocID".ToLower().Equals(transformedKey.ToLower()))
						{
							transformedKey = "DocID";
							f.identifier = true;
							identifierAssigned = true;
						}
						f.workspaceColumn = transformedKey;
						mapping.FieldList.Add(f);
						columnIndex++;
					}
					if (!identifierAssigned)
					{
						Console.WriteLine("WARNING: no identifier detected, using field " + mapping.FieldList[0].loadfileColumn + " as implicit identifier");
						mapping.FieldList[0].identifier = true;
					}
				}
				foreach (Field field in mapping.FieldList)
				{
					// Make sure the load file has the specified field
					string loadfileColumn = field.loadfileColumn;
					if (!columnMap.ContainsKey(loadfileColumn))
					{
						// Any mapped loadfile column missing from the header stops the import with
						// an exception.
						throw new Exception("Column " + loadfileColumn + " defined in the mapping file could not be found in the loadfile");
					}
					int loadfileIndex = columnMap[loadfileColumn];
					for (int i = 0; i < threadCount; i++)
					{
						// Table columns follow mapping order and are named by workspace column, so
						// repeating a workspace name makes DataTable throw on the duplicate.
						dataTables[i].Columns.Add(field.workspaceColumn);
					}
					if (!loadfileColumnLookup.ContainsKey(loadfileIndex))
					{
						loadfileColumnLookup.Add(loadfileIndex, new HashSet<int>());
					}
					// One loadfile column may feed several table columns; e.g. two mappings from
					// loadfile index 0 give lookup {0: {0, 1}}.
					loadfileColumnLookup[loadfileIndex].Add(currentIndex);
					if ("File".Equals(field.workspaceColumn))
					{
						// If several mappings target File or Extracted Text, the last one sets the
						// path column.
						fileColumn = loadfileIndex;
					}
					else if ("Extracted Text".Equals(field.workspaceColumn))
					{
						extractedTextColumn = loadfileIndex;
					}
					currentIndex++;
				}

				int nextThreadIndex = 0;

				while (!parser.EndOfData)
				{
					DataTable dataTable = dataTables[nextThreadIndex];
					EventHandler eventHandler = eventHandlers[nextThreadIndex];
					DataRow newDataRow = dataTable.NewRow();
					string[] fields = parser.ReadFields();
					columnIndex = 0;
					foreach (string field in fields)
					{
						string value;
						if (parser.HasFieldsEnclosedInQuotes)
						{
							value = field;
						}
						else
						{
							value = field.Replace(quote, "");
						}

						if (columnIndex == fileColumn || columnIndex == extractedTextColumn)
						{
							if (value.Length > 0)
							{
								ZlpFileInfo path = new ZlpFileInfo(value);
								if (mappedDriveLetter != null && originalLoadFileInfoDirectory.ToString().StartsWith(@"\\"))
								{
									if ((Path.IsPathRooted(value) && path.Directory.ToString().StartsWith(originalLoadFileInfoDirectory.ToString())) || !Path.IsPathRooted(value))
									{
										string relativePath = path.MakeRelativeTo(originalLoadFileInfoDirectory);
										value = mappedDriveLetter + @"\" + relativePath;
									}
								}
								else if (!Path.IsPathRooted(value))
								{
									value = path.MakeAbsoluteTo(loadfileFileInfo.Directory).ToString();
								}
							}
						}
						// Loadfile columns with no mapping are dropped; missing trailing fields
						// leave their table columns null.
						if (loadfileColumnLookup.ContainsKey(columnIndex))
						{
							foreach (int mappingIndex in loadfileColumnLookup[columnIndex])
							{
								newDataRow.SetField<string>(mappingIndex, value);
							}
						}
						columnIndex++;
					}
					dataTable.Rows.Add(newDataRow);
					eventHandler.tableLineIdToLoadfileLineId.Add(loadfileLineCount);
					// Round robin: with 3 threads, data rows 0, 1, 2, 3 go to tables 0, 1, 2, 0.
					nextThreadIndex++;
					if (nextThreadIndex == threadCount)
					{
						nextThreadIndex = 0;
					}
					loadfileLineCount++;
				}
			}
			Console.WriteLine("Loadfile records count: " + loadfileLineCount);
		}
	}
}
