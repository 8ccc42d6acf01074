/*
 * Runs a native worker executable as a child process and drives it through a request/response
 * protocol of protobuf messages, carried either through a named shared-memory buffer guarded by a
 * named mutex or through the child's redirected stdin/stdout. The static init method finds the
 * executable, starts one probe instance to check the handshake and version compatibility, ends it,
 * and caches the outcome in a static status object. Each public API method builds a ToNative
 * message, sends it with sendPBMessage and blocks in waitForMessage until the expected reply type
 * arrives. While it waits, waitForMessage also serves the child's callbacks: reads from and writes
 * to the IBasicIO objects registered in m_fileslist under integer ids, file-creation requests,
 * log, metrics and pulse traffic. Repeated warning, error and fatal log messages are counted in a
 * histogram and held back past a cap until UpdateOILinkMetricsData flushes them.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Reflection;
using OILink.API;
using OutsideIn;
using OutsideIn.Common;
using OutsideIn.Common.Interface;
using OutsideIn.MetricKeysData;

namespace OILink
{
	using oilinkmessages;
	using System.Security;
	using System.IO;
	using System.Diagnostics;
	using System.Threading;
	using System.IO.MemoryMappedFiles;
	using OutsideIn.Annotations;
	using OutsideIn.Exporter.Json;
	using Google.Protobuf;
	using System.Threading.Tasks;
	using OutsideIn.Options;

	/// <summary>
	/// An instance of an OutsideIn native process. Use this object to perform IO and/or rendering.
	/// </summary>
	public class OILink : IOILink, IProcessOwner
	{
		/// <summary>
		/// Static switches shared by every instance; init sets each from whether an environment
		/// variable exists, and startExe turns each set switch into a command-line flag for the
		/// child.
		/// </summary>
		static Boolean m_printDebug = false;
		static Boolean m_printDebugIo = false;
		static Boolean m_noSourceCache = false;
		static Boolean m_noSinkCache = false;
		/// <summary>
		/// When true, startExe redirects the child's stderr and OnErrorDataHandler echoes each line
		/// to this process's console; init forces it on whenever either debug switch is set.
		/// </summary>
		static Boolean m_redirectStdErr = false;
		/// <summary>
		/// Null means no live child. Several methods read ExitCode, which throws
		/// InvalidOperationException while the process still runs, and reset this field to null
		/// once that read succeeds.
		/// </summary>
		Process m_nativeProcess = null;
		/// <summary>
		/// Stays -1 until the start handshake, then holds the id the child reports in its Imhere
		/// reply, not the id of the Process object.
		/// </summary>
		int m_nativeProcessId = -1;
		/// <summary>
		/// Invoked at most once, by handleNewFileInfo on the first Root association, and cleared
		/// right after that call.
		/// </summary>
		RootFileCreated _rootFileCreationNotifier;

		/// <summary>
		/// Copied into every OILogMessage and OILinkLogMessage this class builds, so log entries
		/// from one conversion carry the same id.
		/// </summary>
		string m_ConversionId = null;

		/// <summary>
		/// Flat array of pairs: even indexes hold keys and odd indexes hold values. startExe adds
		/// Length/2 pairs to the child's environment, so a trailing key without a value is ignored.
		/// </summary>
		static string[] m_additionalEnv = null;
		/// <summary>
		/// The child's stdin writer and stdout reader. Only pipe mode (UseSharedMemory false) sets
		/// them; shared-memory mode leaves both null.
		/// </summary>
		StreamWriter m_nativeCin = null;
		StreamReader m_nativeCout = null;



		/// <summary>
		/// Maps the integer IO ids sent to the child onto the local sources and sinks. The child
		/// refers to them only by id in later read, write, size and EOF callbacks. Entries are
		/// added when a source or sink is registered and removed on Iodataeof. FIGetFileId clears
		/// the whole map, and DACloseDocument clears it by default.
		/// </summary>
		Dictionary<int, IBasicIO> m_fileslist = new Dictionary<int, IBasicIO>();
		/// <summary>
		/// Next IO id to hand out. Each registration takes the current value and increments it;
		/// nothing in this class resets it, so ids keep growing across documents.
		/// </summary>
		int m_MaxFileID = 0;
		IOILinkFileIdResult m_inputFileId = null;
		/// <summary>
		/// Target for the child's file, page and open callbacks. EXOpenExport and SetCallback
		/// replace it, and both fall back to m_defaultcallback when given null.
		/// </summary>
		IOILinkCallback m_callback = null;
		IOILinkCallback m_defaultcallback = null;
		/// <summary>
		/// Input, output and template directories taken from the underlying files of registered
		/// sources, sinks and options. DACloseDocument clears all three.
		/// </summary>
		DirectoryInfo m_outputDirectory = null;
		DirectoryInfo m_inputDirectory = null;
		DirectoryInfo m_templateDirectory = null;
		/// <summary>
		/// Chooses the transport. startExe sets up only the channel for the current value, and the
		/// read, send and close paths test it again on each call, so it must not change while a
		/// started process is in use.
		/// </summary>
		public static bool UseSharedMemory = true;

		/// <summary>
		/// Count of items this process has been used for. Only increaseAge changes it, and
		/// SetMetricsDict reports it as ProcessAge.
		/// </summary>
		int m_age = 0;

		/// <summary>
		/// Static cache of the init result. Once set, init returns it without probing again. It
		/// becomes null again only when init fails with an exception that is not an IOException.
		/// </summary>
		static OILinkStatus _Status = null;

		/// <summary>
		/// Gets the process id of the native process
		/// </summary>
		public int NativeProcessId { get { return m_nativeProcessId; } }

		public string ConversionId { get { return m_ConversionId; } set { this.m_ConversionId = value; } }

		/// <summary>
		/// Sets the maximum amount of memory used by process.  0 means no limit.
		/// </summary>
		/// <param name="MemoryLimit">Amount of memory in Megabytes</param>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public static void SetProcessMemoryLimit(int MemoryLimit)
		{
		}

		/// <summary>
		/// Remains null until SetMetricsDict runs; every use below either tests it for null or
		/// calls through it with the null-conditional operator.
		/// </summary>
		OILinkMetricsData _oiLinkMetricsData;
		private MetricsCollector _Metrics { get; set; } = null;

		/// <summary>
		/// The handler must be non-null for the initial metrics to be written. Those lines
		/// dereference _Status.VersionInfo, so a successful init has to come first. The same native
		/// version string is written to both ServiceVersion and OIVersion. ProcessMemLimit is -1
		/// unless a shared-memory start recorded a limit.
		/// </summary>
		public void SetMetricsDict(MetricsCollector MetricsHandler, bool GenerateHash)
		{
			_Metrics = MetricsHandler;
			_oiLinkMetricsData = new OILinkMetricsData(MetricsHandler, GenerateHash);
			if (_Metrics != null)
			{
				_Metrics.SetMetric(OIMetricElements.ServiceVersion, _Status.VersionInfo.ToShortVersionString());
				_Metrics.SetMetric(OIMetricElements.OIVersion, _Status.VersionInfo.ToShortVersionString());
				_Metrics.SetMetric(OIMetricElements.ProcessPID, m_nativeProcessId);
				_Metrics.SetMetric(OIMetricElements.ProcessAge, m_age);
				_Metrics.SetMetric(OIMetricElements.ThreadId, Thread.CurrentThread.ManagedThreadId);
				_Metrics.SetMetric(OIMetricElements.ProcessMemLimit, _CurrentProcessMemoryLimit);
			}
		}

		/// <summary>
		/// Flushing also clears the log histogram, so the per-message cap applies separately to
		/// each interval between calls.
		/// </summary>
		public void UpdateOILinkMetricsData()
		{
			_oiLinkMetricsData?.UpdateMetrics();
			//Output all the log messages we received from the native process
			OutputLogMessages();
		}

		/// <summary>
		/// The caller attributes are filled by the compiler with the calling line, file and member.
		/// Only the file name, not its full path, goes into the verbose log entry.
		/// </summary>
		private void DebugPrint(string strMsg,
					[System.Runtime.CompilerServices.CallerLineNumber] int lineNumber = 0,
					[System.Runtime.CompilerServices.CallerFilePath] string callingFilePath = "",
					[System.Runtime.CompilerServices.CallerMemberName] string caller = null)
		{
			OILogMessage logmsg = new OILogMessage(m_ConversionId, strMsg, lineNumber, Path.GetFileName(callingFilePath), caller);
			OutsideInGlobals.Logger?.LogVerbose("{@oilmsg}", logmsg);
		}

		/// <summary>
		/// Same as the overload above, but the exception is attached to the verbose log entry.
		/// </summary>
		private void DebugPrint(Exception ex, string strMsg,
		[System.Runtime.CompilerServices.CallerLineNumber] int lineNumber = 0,
		[System.Runtime.CompilerServices.CallerFilePath] string callingFilePath = "",
		[System.Runtime.CompilerServices.CallerMemberName] string caller = null)
		{
			OILogMessage logmsg = new OILogMessage(m_ConversionId, strMsg, lineNumber, Path.GetFileName(callingFilePath), caller);
			OutsideInGlobals.Logger?.LogVerbose(ex, "{@oilmsg}", logmsg);
		}

		private static bool _UseSharedMemory = true;

		/// <summary>
		/// Stays -1 unless a shared-memory start in startExe records Config.ProcessMemoryLimit.
		/// Pipe mode never changes it.
		/// </summary>
		private int _CurrentProcessMemoryLimit = -1;

		/// <summary>
		/// Start the OutsideIn native process. Do not call this method directly, instead use the OILink.init method.
		/// </summary>
		/// <param name="Config"></param>
		public OILink(IOILinkConfiguration Config)
		{
			// The default callback is bound to this instance before the child starts, so
			// m_callback always has a fallback. startProcess throws when the child cannot be
			// started or does not complete the handshake, so a constructed instance has a running
			// child.
			m_nativeProcess = null;
			OILinkCallback callBack = new OILinkCallback();
			callBack.setOILink(this);
			m_defaultcallback = callBack;
			startProcess(Config);
			DebugPrint("Process: " + m_nativeProcessId.ToString());
		}

		/// <summary>
		/// Locates and starts an OutsideIn Native process. This method should always be used instead of using the
		/// OILink constructor directly. You should not keep the OILink instance around, but should instead use the
		/// status returned from this method to get the latest OILink instance to use.
		/// It is OK to keep a copy of the unmanaged OILink that is returned.
		/// </summary>
		/// <param name="OILinkDir">A non-null installation directory containing the OILink executable to be used</param>
		/// <param name="Config"></param>
		/// <returns>A status object giving detailed information on why wsuccess or failure occurred</returns>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public static IOILinkStatus init(DirectoryInfo OILinkDir, IOILinkConfiguration Config)
		{
			// Uses a default worker timeout of 10000 milliseconds.
			return init(OILinkDir, 10000, Config);
		}

		/// <summary>
		/// Locates and starts an OutsideIn Native process. This method should always be used instead of using the OILink constructor 
		/// directly.  You should not keep the OILink instance around, but should instead use the status returned from this
		/// method to get the latest OILink instance to use. It is OK to keep a copy of the unmanaged OILink that is returned.
		/// </summary>
		/// <param name="OILinkDir">A non-null installation directory containing the OILink executable to be used</param>
		/// <param name="WorkerProcessTimeOut">The maximum time in milliseconds to wait for the converter process to act.  0 means no limit</param>
		/// <param name="Config"></param>
		/// <returns>A status object giving detailed information on why success or failure occurred</returns>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public static IOILinkStatus init(DirectoryInfo OILinkDir, uint WorkerProcessTimeOut, IOILinkConfiguration Config)
		{
			// Collects one line for most probed locations. The text becomes part of the problem
			// message when no executable is found or the start fails.
			StringBuilder sb = new StringBuilder();

			// Returns the cached result from any earlier call. A later call with another
			// directory, timeout or configuration has no effect until the cache is cleared.
			if (_Status != null)
			{
				return _Status;
			}
			_Status = new OILinkStatus();

			// Only the presence of each variable matters; its value is never read.
			m_redirectStdErr = Environment.GetEnvironmentVariable("OILinkRedirectStderr") != null;
			m_printDebugIo = Environment.GetEnvironmentVariable("OILinkPrintDebugIo") != null;
			m_printDebug = Environment.GetEnvironmentVariable("OILinkPrintDebug") != null;
			if (m_printDebug || m_printDebugIo)
			{
				// if debugging is on, redirect stderr from child process to our debug window.
				m_redirectStdErr = true;
			}
			m_noSourceCache = Environment.GetEnvironmentVariable("OILinkNoSourceCache") != null;
			m_noSinkCache = Environment.GetEnvironmentVariable("OILinkNoSinkCache") != null;

			string nativedir = null;
			string oilinkdir = null;

			// Locations are tried in a fixed order, and the first one containing oilink.exe wins:
			// the directory argument, the OILinkLocation environment variable, an "oi" folder
			// under the application base directory, then an "oi" folder next to the executing
			// assembly. The environment-variable attempt is not recorded in sb.
			if (OILinkDir != null)
			{
				oilinkdir = OILinkDir.FullName;

				if (DirectoryContainsOILinkExe(oilinkdir))
				{
					nativedir = oilinkdir;
				}
				sb.AppendLine(string.Format("Attempted to use directory provided {0} - Success : {1}", oilinkdir, (nativedir != null)));
			}

			if (nativedir == null)
			{
				oilinkdir = Environment.GetEnvironmentVariable("OILinkLocation");
				if (DirectoryContainsOILinkExe(oilinkdir))
				{
					nativedir = oilinkdir;
				}
			}

			if (nativedir == null)
			{
				oilinkdir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"oi");
				if (DirectoryContainsOILinkExe(oilinkdir))
				{
					nativedir = oilinkdir;
				}
				sb.AppendLine(string.Format("Attempted to use oi subdirectory relative to location where the application is located {0} - Success : {1}", oilinkdir, (nativedir != null)));
			}

			if (nativedir == null)
			{
				oilinkdir = Path.Combine(Directory.GetParent(Assembly.GetExecutingAssembly().Location).FullName, @"oi");
				if (DirectoryContainsOILinkExe(oilinkdir))
				{
					nativedir = oilinkdir;
				}
				sb.AppendLine(string.Format("Attempted to use oi subdirectory relative to location where oi.dll (or oilink.dll) is located {0} - Success : {1}", oilinkdir, (nativedir != null)));
			}

			if (nativedir == null)
			{
				OutsideInGlobals.Logger?.LogInformation("OILink Load failed - information {@loadstatus}", sb.ToString());
				_Status.setProblem(string.Format("The Outside In executable could not be located{0}{1}", Environment.NewLine, sb));
				_Status.setAvailable(false);
				return (_Status); // return failure.
			}

			// setExecutable must run before the constructor below, because startExe reads the path
			// back from _Status.
			FileInfo oilinkfile = new FileInfo(Path.Combine((nativedir), @"OILink.exe"));

			_Status.setExecutable(oilinkfile);

			OILink newProcess = null;

			try
			{
				// Creates a probe instance, which starts the child and completes the handshake. On
				// success the status is marked available and the native version is stored. The
				// finally block ends the probe even on the success return, so init never leaves a
				// child running; later users create their own instances.
				newProcess = new OILink(Config);
				if (newProcess.m_nativeProcess != null)
				{
					_Status.setAvailable(true);
					// GetVersionInfo throws when the versions do not match. That exception is not
					// an IOException, so it escapes init after the cached status is cleared.
					_Status.VersionInfo = newProcess.GetVersionInfo();
					OutsideInGlobals.Logger?.LogInformation("OILink executable to use: {@path}", oilinkfile.FullName);
					return (_Status); // return success.
				}

				//check if user name attempt to auth with user names
				if (Config.Authenticate != null)
				{
					sb.AppendLine("OILink was attempted to be used with User Authentication");
				}
				else
				{
					sb.AppendLine("OILink was attempted to be used without User Authentication");
				}
				_Status.setProblem(string.Format("Failed to start OILink executable{0}{1}", Environment.NewLine, sb));
			}
			catch (IOException e)
			{
				// distinguish this as a system problem						
				_Status.setProblem(e.Message + Environment.NewLine + sb);
			}
			catch (Exception)
			{
				// Clearing the cache lets a later init call probe again instead of returning this
				// partly filled status.
				_Status = null;
				throw;
			}
			finally
			{
				//Setup the pulse monitoring timeout value
				OILinkMonitor.WorkerProcessTimeout = WorkerProcessTimeOut;

				// Ends the probe child on every path where the constructor returned. If the
				// constructor threw, newProcess is still null and nothing is ended here. The
				// timeout set just above is applied only on calls that get past the cached-status
				// check.
				if (newProcess != null)
				{
					newProcess.endProcess();
				}
			}

			return (_Status);
		}

		/// <summary>
		/// A null name returns false without touching the file system. File.Exists also returns
		/// false when the directory does not exist.
		/// </summary>
		static bool DirectoryContainsOILinkExe(string DirName)
		{
			if (DirName == null)
			{
				return false;
			}

			return File.Exists(Path.Combine(DirName, @"oilink.exe"));
		}

		/// <summary>
		/// Increases the internal counter of how many files or documents this process has been used for.
		/// </summary>
		/// <param name="count">the number of items to add to the process age count.</param>
		public void increaseAge(int count)
		{
			// Plain addition with no range check, so a negative count lowers the age.
			m_age = m_age + count;
		}

		/// <summary>
		/// Gets the number of files or documents this process has been used for.
		/// </summary>
		/// <returns></returns>
		public int getAge()
		{
			return m_age;
		}

		/// <summary>
		/// Checks to see if the native process is still running. If the process is dead, it 
		/// sets internal variables to reflect this.
		/// </summary>
		/// <param name="PossibleInterruptError">The caller will handle any InterruptedException</param>
		/// <returns></returns>
		public Boolean isAlive(Boolean PossibleInterruptError)
		{
			// Reading ExitCode succeeds only after the child has exited; in that case the state is
			// cleared and false is returned. While the child runs, the read throws
			// InvalidOperationException, which falls through to return true. For a thread
			// interrupt, true is returned when PossibleInterruptError is set; otherwise the
			// interrupt is rethrown.
			if (m_nativeProcess == null)
			{
				return (false);
			}

			try
			{
				int x = m_nativeProcess.ExitCode;
				// process has ended.
				m_nativeProcess = null;
				closeNativeIO();
				return (false);
			}
			catch (ThreadInterruptedException)
			{
				// If this was called by the monitor thread to check on the worker thread then we are being way
				// too paranoid.  A thread Interrupted Exception by itself should not be a fatal error
				if (PossibleInterruptError)
				{
					OutsideInGlobals.Logger?.LogWarning(string.Format("Thread Id {0} captured thread interrupt exception", Thread.CurrentThread.ManagedThreadId));
					return (true);
				}
				throw;
			}
			catch (InvalidOperationException) // the process is still running.
			{
			}

			return (true);
		}

		/// <summary>
		/// Starts the OutsideIn native process.
		/// </summary>
		void startProcess(IOILinkConfiguration Config)
		{
			// When called from the constructor, m_nativeProcess is null, so the first two blocks
			// are skipped and execution goes straight to startExe. Those blocks handle an existing
			// child: reap it if it exited, or reuse it if it still answers Ready, and end it on an
			// IOException.
			DebugPrint("startProcess begin");
			if (m_nativeProcess != null)  // can exist if we have loaded more than once.
			{
				try
				{
					int exitCode = m_nativeProcess.ExitCode;
					m_nativeProcess = null; // we're successful if we get to this point.
					closeNativeIO();
				}
				catch (InvalidOperationException)
				{  // success, that means the native process is still running, which is ok.
					DebugPrint("OILink process still running, ok");
				}
			}
			if (m_nativeProcess != null)  // can exist if we have loaded more than once.
			{
				try
				{
					if (checkReady())
					{
						return;
					}
				}
				catch (IOException)
				{
					DebugPrint("Killing OILink");
					endProcess();
				}
			}

			if (m_nativeProcess == null)
			{
				// After launch, the 250 ms pause gives a child that fails at startup time to exit,
				// so the ExitCode check below can see it.
				startExe(Config);
				try
				{
					Thread.Sleep(250);
				}
				catch (Exception)
				{
					// Thread.Sleep throws ThreadInterruptedException when the thread is
					// interrupted. Setting the interrupt again keeps that state for the next
					// blocking call instead of losing it.
					Thread.CurrentThread.Interrupt();
				}
				try
				{
					// A successful ExitCode read means the child already exited, and every such
					// path ends in a throw. For a non-zero code, a background task waits up to 10
					// s for a final message. If that message is an Errorresponse,
					// handleErrorMessage throws inside the task and Task.Wait rethrows it wrapped
					// in an AggregateException. If the wait times out, an OILinkException is
					// thrown. Otherwise the generic "Failed to start" exception follows.
					int exitCode = m_nativeProcess.ExitCode;
					if (exitCode != 0)
					{
						//start a task that waits for message
						Task<oilinkmessages.ToClient> exitCodeWaitTask = Task.Run(() =>
						{
							oilinkmessages.ToClient clientMsg = readPBMessage();
							if (clientMsg == null || clientMsg.Type == oilinkmessages.ToClient.Types.Type.Errorresponse)
							{
								closeNativeIO();
								OutsideInGlobals.Logger?.LogInformation("Error received from oilink.exe trying to start process.");
								if (clientMsg != null)
								{
									handleErrorMessage(clientMsg.ErrorResponse, "startProcess");
								}
							}
							return clientMsg;
						});

						TimeSpan ts = TimeSpan.FromSeconds(10);
						if (!exitCodeWaitTask.Wait(ts))
						{
							OutsideInGlobals.Logger?.LogInformation("Did not recieve response from oilink.exe trying to start process.");
							throw new OILinkException("Incorrect installation of unmanaged modules (check for possible incompatible OILink.exe version)");
						}
					}
					m_nativeProcess = null;
					closeNativeIO();
					throw new Exception("Failed to start the OILink native process " + _Status.getExecutable().FullName + " returned " + exitCode);
				}
				catch (InvalidOperationException)
				{  // Success.
				}

				//  Get the process id and send a start message.
				try
				{
					// Start handshake: send Starting with this process's id and expect Imhere
					// back, which carries the child's own process id.
					oilinkmessages.ToNative startMsg = new oilinkmessages.ToNative();
					startMsg.Type = oilinkmessages.ToNative.Types.Type.Starting;

					oilinkmessages.OIStart start = new oilinkmessages.OIStart();
					start.ProcessId = Process.GetCurrentProcess().Id;
					startMsg.OiStartData = start;
					sendPBMessage(startMsg);
					oilinkmessages.ToClient response = readPBMessage();
					if (response == null || response.Type != oilinkmessages.ToClient.Types.Type.Imhere)
					{
						if (response == null)
						{
							OutsideInGlobals.Logger?.LogInformation("Message from oilink.exe is null");
						}
						else
						{
							OutsideInGlobals.Logger?.LogInformation("Message from oilink.exe was of type {@type} while expecting Imhere", response.Type);
						}
						// Only OILinkException escapes the handshake. Any other exception is
						// swallowed below, and checkReady then tests the link a second time.
						throw new OILinkException("Incompatible OILink.exe version possibly used - Expected message " + ToClient.Types.Type.Imhere +
							" but received " + response + " from OILink native process");
					}
					m_nativeProcessId = response.ImHere.ProcessId;
				}
				catch (OILinkException)
				{
					throw; // I fully expect to thrown, I want to propagate this.
				}
				catch (Exception)
				{  // failure!
				}

				// Still non-null in the normal case; it only becomes null here if
				// handleErrorMessage cleared it during the reads above.
				if (m_nativeProcess == null)
				{
					throw new OILinkException("Failed to start the OILink native process");
				}
				checkReady();
			}
		}

		/// <summary>
		/// Decommissions the native handles
		/// </summary>
		void closeNativeIO()
		{
			// In shared-memory mode only the map and view fields are cleared; the mutex and
			// semaphore stay as they are. readSMMessage and sendSMMessage test _MemMapFileStream
			// for null, so after this a read returns null and a send throws
			// InvalidOperationException.
			if (UseSharedMemory)
			{
				_MemMapFileStream = null;
				_MemMapFile = null;
				return;
			}

			// In pipe mode each pipe end is closed on its own. Close errors are printed to the
			// console rather than thrown, and both fields end up null either way.
			if (m_nativeCin != null)
			{
				try
				{
					m_nativeCin.Close();
				}
				catch (Exception e1)
				{
					System.Console.WriteLine(e1.Message);
				}
				m_nativeCin = null;
			}

			if (m_nativeCout != null)
			{
				try
				{
					m_nativeCout.Close();
				}
				catch (Exception e1)
				{
					System.Console.WriteLine(e1.Message);
				}
				m_nativeCout = null;
			}
		}

		/// <summary>
		/// Check to see whether the native process acknowledges us.
		/// This method also implicitly acknowledges that the native
		/// process is still running, so you can also use this to
		/// check if the process is responsive.  In either case when
		/// if the communication us failing, and IOException will be
		/// thrown.
		/// </summary>
		/// <returns></returns>
		bool checkReady()
		{
			// Either returns true or throws; it never returns false. It reads exactly one message
			// directly rather than through waitForMessage, so a log, pulse or metrics message
			// arriving first makes it fail.
			oilinkmessages.ToNative ready = new oilinkmessages.ToNative();
			ready.Type = oilinkmessages.ToNative.Types.Type.Ready;
			sendPBMessage(ready);
			oilinkmessages.ToClient response = readPBMessage();
			if (response == null || response.Type != oilinkmessages.ToClient.Types.Type.Ready)
			{
				DebugPrint("OILink not ready");
				throw new OILinkException("Ready message did not produce Ready response from native process, instead received " + response);
			}
			DebugPrint("OILink ready");
			return (true);
		}

		/// <summary>
		/// Gets the version and possibly build information for the native code
		/// </summary>
		/// <returns></returns>
		OITVersion GetVersionInfo()
		{
			// Makes two round trips. The first reads the core version and rejects any major
			// version below 2020. The second checks protocol compatibility: the proto file version
			// must be 3, and the highest value of each message-type enum must match what the child
			// reports. So a message type added on one side only fails here. For example, a local
			// ToClient maximum of 40 against a reported 41 throws with both sides' values in the
			// message.
			OITVersion retVal = null;

			oilinkmessages.ToNative outmsg = new oilinkmessages.ToNative();
			outmsg.Type = oilinkmessages.ToNative.Types.Type.Coreversioninfo;
			sendPBMessage(outmsg);
			oilinkmessages.ToClient response = readPBMessage();
			if (response == null || response.Type != oilinkmessages.ToClient.Types.Type.Coreversionresponse)
			{
				throw new OILinkException("Get Core Version message did not produce CoreVersionResponse from native process, instead received " + response);
			}

			retVal = new OITVersion(response.VersionInformation.StrVersion, response.VersionInformation.BuildDate, response.VersionInformation.BuildTime);

			Version oidllver = Assembly.GetExecutingAssembly().GetName().Version;
			if (retVal.MajorVersion < 2020)
			{
				throw new OILinkException(string.Format("Incompatible oilink version. oi.dll version = {0} and oilink.exe version = {1}", oidllver, retVal.ToShortVersionString()));
			}

			outmsg = new oilinkmessages.ToNative();
			outmsg.Type = oilinkmessages.ToNative.Types.Type.Protofileversioninfo;
			sendPBMessage(outmsg);

			response = readPBMessage();
			if (response == null || response.Type != oilinkmessages.ToClient.Types.Type.Protofileversionresponse)
			{
				throw new OILinkException("Get Protofileversioninfo message did not produce Protofileversionresponse from native process, instead received " + response);
			}

			if (response.ProtoFileVersionInformation.ProtoFileVersion != 3
				|| response.ProtoFileVersionInformation.MaxToClientMsgs != Enum.GetValues(typeof(ToClient.Types.Type)).Cast<int>().Max()
				|| response.ProtoFileVersionInformation.MaxToNativeMsgs != Enum.GetValues(typeof(ToNative.Types.Type)).Cast<int>().Max())
			{
				StringBuilder SB = new StringBuilder();

				SB.AppendLine("Incompatible oilink.exe version");

				SB.AppendLine(string.Format("OI.DLL      Version = {0}  ProtoVersion = {1}   ToNativeMsg Count = {2} ToClientMsg Count = {3}",
					oidllver, 3, Enum.GetValues(typeof(ToNative.Types.Type)).Cast<int>().Max(), Enum.GetValues(typeof(ToClient.Types.Type)).Cast<int>().Max()));
				SB.AppendLine(string.Format("OiLink.exe  Version = {0}  ProtoVersion = {1}   ToNativeMsg Count = {2} ToClientMsg Count = {3}",
					retVal.ToShortVersionString(), response.ProtoFileVersionInformation.ProtoFileVersion, response.ProtoFileVersionInformation.MaxToNativeMsgs, response.ProtoFileVersionInformation.MaxToClientMsgs));

				throw new OILinkException(SB.ToString());
			}
			return retVal;
		}

		/// <summary>
		/// Cleanly stops and ends the native OI process.
		/// </summary>
		public void endProcess()
		{
			// Shuts the child down in three steps. If it already exited, only the state is
			// cleared. Otherwise an Exit message is sent, the thread waits 100 ms, and ExitCode is
			// read again; a child that is still running is then killed. Every path except the
			// early returns ends with the field nulled and the IO closed.
			DebugPrint("endProcess begin");
			if (m_nativeProcess == null)
			{
				DebugPrint("endProcess nativeProcess == null");
				return;
			}

			//  First try to end it nicely.
			try
			{
				int x = m_nativeProcess.ExitCode;
				// process has ended.
				m_nativeProcess = null;
				closeNativeIO();
				DebugPrint("endProcess nativeProcess has exited");
				return;
			}
			catch (InvalidOperationException)
			{
				// success, means native process is still running, which is ok
			}

			DebugPrint("endProcess sending Exit message");
			try
			{
				oilinkmessages.ToNative exitMsg = new oilinkmessages.ToNative();
				exitMsg.Type = oilinkmessages.ToNative.Types.Type.Exit;
				// Send failures are only logged, so a broken channel still lets the kill step
				// below run.
				sendPBMessage(exitMsg);
			}
			catch (IOException e)
			{
				DebugPrint("endProcess Exit send got exception " + e);
			}
			catch (System.ApplicationException e)
			{
				DebugPrint("ApplicationException occurred " + e.Message);
			}

			try
			{
				System.Threading.Thread.Sleep(100);
			}
			catch (InvalidOperationException)
			{
				System.Threading.Thread.CurrentThread.Interrupt();
			}

			//  hopefully it ended nicely.
			//  Otherwise, let's kill it.
			try
			{
				DebugPrint("endProcess checking exit value");
				int x = m_nativeProcess.ExitCode;
				DebugPrint("endProcess nativeProcess has exited");
			}
			catch (InvalidOperationException)
			{   // Success, we've nuked it.
				try
				{
					// Kill errors are ignored; the state is cleared below whether or not the kill
					// succeeded.
					m_nativeProcess.Kill();
				}
				catch (Exception)
				{
					// do nothing
				}
				DebugPrint("endProcess nativeProcess was destroyed");
			}
			m_nativeProcess = null; // we're successful if we get to this point.
			closeNativeIO();
		}

		/// <summary>
		/// Runs on a thread-pool thread for each redirected stderr line. At end of stream Data is
		/// null, and WriteLine then prints an empty line.
		/// </summary>
		private static void OnErrorDataHandler(object sendingProcess, DataReceivedEventArgs errLine)
		{
			System.Console.WriteLine(errLine.Data);
		}

		//SHARED CONSTANTS
		private const int MMFILESIZE = 65792;
		/// <summary>
		/// startExe builds both names from a fresh GUID for each start, so every child gets its own
		/// mutex and semaphore, and passes them on the command line. The shared map is MMFILESIZE
		/// bytes, and message lengths larger than that are rejected on both read and write.
		/// </summary>
		private string DataMutexName { get; set; }
		private string ProcessSemaphoreName { get; set; }

		/// <summary>
		/// Set by the caller before an export; handleNewFileInfo fires it once on the first Root
		/// file and then resets it to null.
		/// </summary>
		public RootFileCreated RootFileCreationNotifier
		{
			get { return _rootFileCreationNotifier; }
			set { _rootFileCreationNotifier = value; }
		}

		/// <summary>
		/// Controls access to the shared memory IPC buffer
		/// </summary>
		Mutex _SMMutex;

		/// <summary>
		/// A semaphore owned by all processes, the size of which indicates
		/// how many processes have participated in sharing a buffer.
		/// Generally only one should participate.
		/// </summary>
		Semaphore _PSem;

		/// <summary>
		/// What we write to
		/// </summary>
		MemoryMappedFile _MemMapFile;

		/// <summary>
		/// Stream to memory mapped file
		/// </summary>
		MemoryMappedViewStream _MemMapFileStream;

		/// <summary>
		/// Allows the caller to block all InterruptExceptions and release the mutex to allow the Native worker thread to terminate cleanly
		/// </summary>
		public void ReleaseLocalMutex()
		{
			// Blocks on _PSem until it can take the single count that startExe released. It then
			// writes the four bytes W, A, I, T at offset 0, in place of the T/S or T/C tag, and
			// releases the data mutex. ReleaseMutex throws ApplicationException unless the calling
			// thread owns the mutex. Once _SMMutex is null, any later send or read on this
			// instance fails.
			if (UseSharedMemory)
			{
				bool x = _PSem.WaitOne();

				// compose a termination message
				_MemMapFileStream.Seek(0, SeekOrigin.Begin);
				byte[] terminatestr = new byte[] { (byte)'W', (byte)'A', (byte)'I', (byte)'T' };
				_MemMapFileStream.Write(terminatestr, 0, terminatestr.Length);

				//Now release the mutex which wakes up the other process
				_SMMutex.ReleaseMutex();
				_SMMutex = null;
			}
		}

		/// <summary>
		/// Called only ever in the context of the native process
		/// </summary>
		public void LockLocalMutex()
		{
			// Opens the data mutex by name and blocks until it is acquired, then adds one count to
			// _PSem. The semaphore's maximum is 1, so this Release throws SemaphoreFullException
			// unless a WaitOne, such as the one in ReleaseLocalMutex, took the count first.
			if (UseSharedMemory)
			{
				_SMMutex = Mutex.OpenExisting(DataMutexName);
				_SMMutex.WaitOne();

				// increase the number of open processes that will use this shared memory
				_PSem.Release();
			}
		}

		/// <summary>
		/// Synchronized on an instance method locks on this object, so two starts on the same
		/// instance cannot overlap.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		void startExe(IOILinkConfiguration Config)
		{
			m_nativeCin = null;
			m_nativeCout = null;
			try
			{
				DebugPrint("starting OILink");
				ProcessStartInfo startInfo = new ProcessStartInfo(_Status.getExecutable().FullName);

				if (UseSharedMemory)
				{
					// Creates the map, a view over it, a semaphore with count 0 and maximum 1 that
					// is released once to 1, and a data mutex that the current thread owns from
					// creation. Because the mutex starts owned, the child cannot touch the buffer
					// until the first sendSMMessage releases it. A .NET Mutex can only be released
					// by its owning thread, so all later sends and reads must run on the thread
					// that started the process.
					Guid g = Guid.NewGuid();
					string dispatchGuid = g.ToString();

					string sharedFileName = "SharedMemFile_" + dispatchGuid;
					DataMutexName = "Global_OIMutex_" + dispatchGuid;
					ProcessSemaphoreName = "Global_OISemaphore_p_" + dispatchGuid;

					//CREATE A MEMORY MAPPED FILE 
					_MemMapFile = MemoryMappedFile.CreateNew(sharedFileName, MMFILESIZE);

					//MAP A VIEW OF THE FILE WHICH CAN BE USED FOR READING AND WRITING
					_MemMapFileStream = _MemMapFile.CreateViewStream();

					//CREATE THE SEMAPHORE
					_PSem = new Semaphore(0, 1, ProcessSemaphoreName);

					//Add this process to the Owner semaphore count
					_PSem.Release(1);

					// CREATE THE 'CONTROL MUTEX' TO CONTROL ACCESS TO THE MEMORY MAPPED VIEW
					_SMMutex = new Mutex(true, DataMutexName);

					// Example result: "-MEMLIMIT 512 -PPID 1234 -SHMEMHDL SharedMemFile_<guid>
					// Global_OIMutex_<guid> Global_OISemaphore_p_<guid>", with the debug and cache
					// switches appended afterwards.
					startInfo.Arguments = string.Format("-MEMLIMIT {0} -PPID {1} -SHMEMHDL {2} {3} {4}",
						Config.ProcessMemoryLimit,
						Process.GetCurrentProcess().Id,
						sharedFileName,
						DataMutexName,
						ProcessSemaphoreName);

					// Shared-memory mode needs no pipes, so standard input and output stay
					// unredirected.
					startInfo.RedirectStandardInput = false;
					startInfo.RedirectStandardOutput = false;
					_CurrentProcessMemoryLimit = Config.ProcessMemoryLimit;
				}
				else
				{
					startInfo.RedirectStandardInput = true;
					startInfo.RedirectStandardOutput = true;
					// Pipe mode passes only the memory limit and parent id and leaves
					// _CurrentProcessMemoryLimit unchanged.
					startInfo.Arguments = string.Format("-MEMLIMIT {0} -PPID {1}", Config.ProcessMemoryLimit, System.Diagnostics.Process.GetCurrentProcess().Id);
				}

				if (m_printDebug)
				{
					startInfo.Arguments = startInfo.Arguments + " -DEBUG";
				}
				if (m_printDebugIo)
				{
					startInfo.Arguments = startInfo.Arguments + " -DEBUGIO";
				}
				if (m_noSourceCache)
				{
					startInfo.Arguments = startInfo.Arguments + " -NOSOURCECACHE";
				}
				if (m_noSinkCache)
				{
					startInfo.Arguments = startInfo.Arguments + " -NOSINKCACHE";
				}
				// Stream redirection and starting under another user name both require
				// UseShellExecute to be false.
				startInfo.UseShellExecute = false;
				startInfo.WindowStyle = ProcessWindowStyle.Hidden;
				startInfo.CreateNoWindow = true;


				// The password form depends on AuthenticationMethod. Any other method sets only
				// the user name.
				if (Config.Authenticate != null)
				{
					startInfo.UserName = Config.Authenticate.UserName;

					switch (Config.Authenticate.AuthenticationMethod)
					{
						case AuthenticationMethod.UsernameSecureStringPassword:
							startInfo.Password = Config.Authenticate.SecureStringPassword;
							break;
						case AuthenticationMethod.UsernameClearTextPassword:
							startInfo.PasswordInClearText = Config.Authenticate.ClearTextPassword;
							break;
						default:
							break;
					}
				}
				else
				{
					startInfo.UserName = null;
					startInfo.Password = null;
				}

				// Adding a key that already exists in the inherited environment makes
				// EnvironmentVariables.Add throw, which the outer catch then wraps.
				if (m_additionalEnv != null)
				{
					for (int i = 0; i < m_additionalEnv.Length / 2; i++)
					{
						String key = m_additionalEnv[i * 2];
						String value = m_additionalEnv[i * 2 + 1];

						DebugPrint("Adding to OILink environment " + key + "=" + value);
						startInfo.EnvironmentVariables.Add(key, value);
					}
				}
				if (m_redirectStdErr)
				{
					startInfo.RedirectStandardError = true;
				}
				try
				{
					// Sets this process's console encodings to ASCII. Failures, for example when
					// no console is attached, are ignored.
					Console.InputEncoding = new ASCIIEncoding();
				}
				catch (Exception)
				{
					// do nothing
				}
				try
				{
					Console.OutputEncoding = new ASCIIEncoding();
				}
				catch (Exception)
				{
					// do nothing
				}
				m_nativeProcess = Process.Start(startInfo);

				// Only pay this penalty if we absolutely MUST use it.
				if (!UseSharedMemory)
				{
					m_nativeCin = m_nativeProcess.StandardInput;
					m_nativeCout = m_nativeProcess.StandardOutput;
				}

				if (m_redirectStdErr)
				{
					m_nativeProcess.ErrorDataReceived += new System.Diagnostics.DataReceivedEventHandler(OnErrorDataHandler);
					m_nativeProcess.BeginErrorReadLine();
				}
			}
			catch (Exception e)
			{
				// A start failure whose message contains "The stub received bad data" is reported
				// as an InvalidDataException about the credentials. Every other failure is wrapped
				// in a generic Exception that keeps the inner exception.
				if (e.Message.Contains("The stub received bad data"))
				{
					throw new InvalidDataException("Could not start OILink with given credentials", e);
				}
				else
				{
					throw new Exception("Cannot start the OILink process - " + e.Message, e);
				}
			}
		}

		public int FIGetFileId(FileInfo finfo, int FIFlags)
		{
			// Checks that the file is non-null and exists, then wraps it read-only and delegates
			// to the IBasicIO overload.
			if (finfo == null)
			{
				throw new OILinkException("Source file may not be null");
			}
			if (!finfo.Exists)
			{
				throw new OILinkException("Source file does not exist");
			}
			return (FIGetFileId(new FileToBasicIO(finfo, false), FIFlags));
		}

		/// <summary>
		/// Determines a document's file type and assigns the document an ID. 
		/// </summary>
		/// <param name="source">The file, buffers, or stream for the source document. Note that the file/stream/buffers must not be closed until after the open/render/close.</param>
		/// <param name="FIFlags">Flags to control how the document's file format is determined. Legal values are 0 and from OilinkConstant.FIGFI_*
		/// Combine all values using the C/C++ "or" (|) operator in C and C++, and using OilinkConstant.Items.Add(FIGFI_*) in Visual Basic NET. </param>
		/// <returns>The file type id of the document</returns>
		public int FIGetFileId(IBasicIO source, int FIFlags)
		{
			// Clears m_fileslist without closing the entries it held, then registers the source
			// under the fixed id 0 without advancing m_MaxFileID. The child reads the source
			// through Ioreadbytes and Iogetfilesize callbacks, which waitForMessage serves until
			// the Figetfileidresponse arrives.
			DebugPrint("FIGetFileId BEGIN");
			if (source == null)
			{
				throw new OILinkException("Source parameter may not be null");
			}
			if (source.CanRead() == false)
			{
				throw new OILinkException("Source must be readable");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Figetfileid;

			oilinkmessages.FIGetFileId request = new oilinkmessages.FIGetFileId();
			// throw away any previously created streams.
			m_fileslist.Clear();
			m_fileslist.Add(0, source);
			request.IoId = 0;
			request.FIFlags = FIFlags;
			toNative.FiGetFileId = request;

			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Figetfileidresponse, "FIGetFileId");

			DebugPrint("FIGetFileId END");

			return (response.FiGetFileIdResponse.FileId);
		}

		public int FIGetFileId(string path, int FIFlags)
		{
			// The child is given the path and opens the file itself, so no IO id is registered and
			// no read callbacks refer back to this side.
			DebugPrint("FIGetFileId BEGIN");
			if (path == null)
			{
				throw new OILinkException("Path parameter may not be null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Figetfileidviapath;

			oilinkmessages.FIGetFileIdViaPath request = new oilinkmessages.FIGetFileIdViaPath();
			request.Path = path;
			request.FIFlags = FIFlags;
			toNative.FiGetFileIdViaPath = request;

			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Figetfileidresponse, "FIGetFileId");

			DebugPrint("FIGetFileId END");

			return (response.FiGetFileIdResponse.FileId);
		}

		public IOIHandle DAOpenDocument(FileInfo finfo)
		{
			// These wrappers pass fiId 0 and the matching InputType: InputFile for a FileInfo,
			// InputMemMap for a memory-mapped file.
			return (DAOpenDocument(new FileToBasicIO(finfo, false), 0, InputType.InputFile));
		}

		public IOIHandle DAOpenDocument(FileInfo finfo, int fiId)
		{
			return (DAOpenDocument(new FileToBasicIO(finfo, false), fiId, InputType.InputFile));
		}

		public IOIHandle DAOpenDocument(IOIMemMapFile MemMapFileInfo)
		{
			return (DAOpenDocument(new MemMapFileToBasicIO(MemMapFileInfo), 0, InputType.InputMemMap));
		}

		public IOIHandle DAOpenDocument(IOIMemMapFile MemMapFileInfo, int fiId)
		{
			return (DAOpenDocument(new MemMapFileToBasicIO(MemMapFileInfo), fiId, InputType.InputMemMap));
		}

		/// <summary>
		/// Opens an OutsideIn document object. 
		/// </summary>
		/// <param name="source">The file, buffers, or stream for the source document. Note that the file/stream/buffers must not be closed until after the open/render/close.</param>
		/// <param name="fiId">The file type's ID. Use FIGetFileId to determine the ID, then store the ID for use with this function to improve performance. Use 0 to determine the ID during open.</param>
		/// <param name="inputType"></param>
		/// <returns>The handle for the document object.</returns>
		public IOIHandle DAOpenDocument(IBasicIO source, int fiId, InputType inputType)
		{
			// Records the source's directory as the input directory when the source has an
			// underlying file, and registers the source under a new id. While waiting for
			// Daopendocumentresponse, the child's reads on that id are served. An InputType
			// missing from the switch leaves IoType unset.
			DebugPrint("DAOpenDocument BEGIN");
			if (source == null)
			{
				throw new OILinkException("source parameter may not be null");
			}
			if (source.CanRead() == false)
			{
				throw new OILinkException("source must be readable");
			}

			FileInfo fileInfo = source.getUnderlyingFile();
			if (fileInfo != null)
			{
				m_inputDirectory = new DirectoryInfo(Path.GetDirectoryName(fileInfo.FullName));
			}

			// Post-increment: when m_MaxFileID is 4, the source is stored under 4 and the counter
			// becomes 5.
			int bufferId = m_MaxFileID++;
			m_fileslist.Add(bufferId, source);
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daopendocument;

			oilinkmessages.DAOpenDocument request = new oilinkmessages.DAOpenDocument();
			request.IoId = bufferId;
			request.FiId = fiId;

			switch(inputType)
			{
				case InputType.InputFile :
					request.IoType = oilinkmessages.IOType.Iofile;
					break;

				case InputType.InputStream :
					request.IoType = oilinkmessages.IOType.Iostream;
					break;

				case InputType.InputMemMap:
					request.IoType = oilinkmessages.IOType.IomemMap;
					break;
			}

			toNative.DaOpenDocument = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Daopendocumentresponse, "DAOpenDocument");

			DebugPrint("DAOpenDocument END");

			return (new OIHandle(response.JustHandle.Handle));
		}

		public void DAOpenNextDocument(IOIHandle hexp, FileInfo source)
		{
			// Same wrappers as for DAOpenDocument; the FileInfo overloads mark the source as
			// InputFile.
			DAOpenNextDocument(hexp, new FileToBasicIO(source, false), 0, InputType.InputFile);
		}

		public void DAOpenNextDocument(IOIHandle hexp, FileInfo source, int fiId)
		{
			DAOpenNextDocument(hexp, new FileToBasicIO(source, false), fiId, InputType.InputFile);
		}

		public void DAOpenNextDocument(IOIHandle hexp, IOIMemMapFile MemMapFileInfo)
		{
			// This FileInfo-less overload passes InputType.InputMemMap for a memory-mapped source,
			// like the overload that takes an fiId.
			DAOpenNextDocument(hexp, new MemMapFileToBasicIO(MemMapFileInfo), 0, InputType.InputMemMap);
		}

		public void DAOpenNextDocument(IOIHandle hexp, IOIMemMapFile MemMapFileInfo, int fiId)
		{
			DAOpenNextDocument(hexp, new MemMapFileToBasicIO(MemMapFileInfo), fiId, InputType.InputMemMap);
		}
		
		/// <summary>
		/// Opens subsequent documents in a zip,tar or other archive style file. 
		/// </summary>
		/// <param name="hdoc">The document object for the archive file.</param>
		/// <param name="source">The source for the new document.</param>
		/// <param name="fiId">The output file type's ID. Use FIGetOutputFileId to determine the ID, then store the ID for use with this function to improve performance. Use 0 to determine the ID during open.</param>
		/// <param name="inputType"></param>

		public void DAOpenNextDocument(IOIHandle hdoc, IBasicIO source, int fiId, InputType inputType)
		{
			// After the Ok reply, a second round trip through DAGetFileId stores the new
			// document's file id in m_inputFileId.
			DebugPrint("DAOpenNextDocument BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("hdoc parameter may not be null");
			}
			if (source == null)
			{
				throw new OILinkException("source parameter may not be null");
			}
			if (source.CanRead() == false)
			{
				throw new OILinkException("source must be readable");
			}

			FileInfo fileInfo = source.getUnderlyingFile();
			if (fileInfo != null)
			{
				m_inputDirectory = new DirectoryInfo(Path.GetDirectoryName(fileInfo.FullName));
			}

			int bufferId = m_MaxFileID++;
			m_fileslist.Add(bufferId, source);

			DebugPrint("Process: " + m_nativeProcessId.ToString() + " File: " + source);
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daopennextdocument;

			oilinkmessages.DAOpenNextDocument request = new oilinkmessages.DAOpenNextDocument();
			request.Handle = hdoc.handle;
			request.IoId = bufferId;
			request.FiId = fiId;

			switch (inputType)
			{
				case InputType.InputFile:
					request.IoType = oilinkmessages.IOType.Iofile;
					break;

				case InputType.InputStream:
					request.IoType = oilinkmessages.IOType.Iostream;
					break;

				case InputType.InputMemMap:
					request.IoType = oilinkmessages.IOType.IomemMap;
					break;
			}

			toNative.DaOpenNextDocument = request;

			sendPBMessage(toNative);

			waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DAOpenNextDocument");

			DebugPrint("DAOpenNextDocument END");
			m_inputFileId = DAGetFileId(hdoc);
		}

		public void DACloseDocument(IOIHandle hdoc, Boolean bCloseAllOpenSrcDocs = true)
		{
			DebugPrint("DACloseDocument BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DACloseDocument called with hdoc == null");
			}
			// The directories are cleared before the request is sent, so they are gone even if the
			// close fails.
			m_inputDirectory = m_outputDirectory = m_templateDirectory = null;

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daclosedocument;
			oilinkmessages.JustHandle request = new oilinkmessages.JustHandle();
			request.Handle = hdoc.handle;
			toNative.JustHandle = request;
			// If the child replies with an error, handleErrorMessage throws inside waitForMessage,
			// the loop below is skipped, and every entry stays registered.
			sendPBMessage(toNative);

			waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DACloseDocument");
			DebugPrint("DACloseDocument END");

			// Closes every registered IBasicIO, including export sinks, then empties the map.
			// m_MaxFileID is not reset, so later ids continue from where they were.
			if (bCloseAllOpenSrcDocs)
			{
				DebugPrint("Closing " + m_fileslist.Count.ToString() + " items in the files list");
				// close any streams or files that are still open

				foreach (IBasicIO basicIO in m_fileslist.Values)
					basicIO.close();

				m_fileslist.Clear();

			}
		}

		public IOILinkFileIdResult DAGetFileId(IOIHandle hdoc)
		{
			// Returns both the raw and the final file id that the child reports for the open
			// document.
			if (hdoc == null)
			{
				throw new OILinkException("DAGetFileId called with hdoc == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dagetfileid;
			oilinkmessages.JustHandle request = new oilinkmessages.JustHandle();
			request.Handle = hdoc.handle;
			toNative.JustHandle = request;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Dagetfileidresponse, "DAGetFileId");

			DebugPrint("File Id: " + response.DaGetFileIdResponse.FileId.ToString());

			return (new OILinkFileIdResult(response.DaGetFileIdResponse.RawFileId, response.DaGetFileIdResponse.FileId));
		}

		public void EXAddKeyValuePairs(IOIHandle hexport, Dictionary<string,string> stringPairs)
		{
			DebugPrint("EXAddKeyValuePairs BEGIN");
			// Pairs with a null value are skipped, so {"a":"1","b":null} sends only the "a" pair.
			// The reply is a plain Ok.
			if (stringPairs == null)
			{
				throw new OILinkException("EXAddKeyValuePairs called with stringPairs == null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Exaddkeyvaluepairs;

			oilinkmessages.EXAddKeyValuePairs request = new oilinkmessages.EXAddKeyValuePairs();
			request.Handle = hexport.handle;
			foreach (string keyItem in stringPairs.Keys)
			{
				if (keyItem != null)
				{
					oilinkmessages.StringKeyValuePair strKeyValuePair = new oilinkmessages.StringKeyValuePair();
					strKeyValuePair.Key = keyItem;
					strKeyValuePair.Value = stringPairs[keyItem];
					if (strKeyValuePair.Value != null)
					{
						request.StringPairs.Add(strKeyValuePair);
					}
				}
			}
			toNative.ExAddKeyValuePairs = request;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "EXAddKeyValuePairs");
		}

		private oilinkmessages.ToClient waitForMessage(oilinkmessages.ToClient.Types.Type type, string callingMethod,
													   [System.Runtime.CompilerServices.CallerLineNumber] int lineNumber = 0,
													   [System.Runtime.CompilerServices.CallerFilePath] string callingFilePath = "",
													   [System.Runtime.CompilerServices.CallerMemberName] string caller = null)
		{
			// Reads messages until one of the requested type arrives and returns it. Every other
			// message is handled in place, often with an acknowledgment. A null read, an
			// Errorresponse or an unknown type ends the wait with an exception. The line, file and
			// member values describe the caller of waitForMessage and go into the per-message log
			// entries.
			DebugPrint("waitForMessage BEGINS, waiting for " + type.ToString());

			bool received = false;
			oilinkmessages.ToClient response = null;

			while (!received)
			{
				response = readPBMessage();
				DebugPrint("waitForMessage receives " + response?.Type.ToString());
				if (response == null)
				{
					// readPBMessage returns null only when the channel is gone or the child has
					// exited, so this is treated as process death.
					throw new OILinkException("Read from oilink returned null indicating the process died");
				}
				if (response.Type != oilinkmessages.ToClient.Types.Type.Logmessage &&
					response.Type != oilinkmessages.ToClient.Types.Type.Pulsemessage && 
					response.Type != oilinkmessages.ToClient.Types.Type.Metricsmessage)
				{
					// Every message that is not log, pulse or metrics traffic counts as activity
					// for OILinkMonitor and is logged with the type being waited for. Pulse
					// messages call Pulse in their own case below.
					OILinkMonitor.Pulse();
					string msg = string.Format("{0} - waiting for {1}", response.Type.ToString(), type);
					OILogMessage logmsg = new OILogMessage(m_ConversionId, msg, lineNumber, callingFilePath, caller);
					OutsideInGlobals.Logger?.LogVerbose("GPB Message", logmsg);
				}
				// The requested type is checked before the switch, so a reply of the wanted type
				// is returned without being dispatched.
				if (response.Type == type)
				{
					received = true;
					break;
				}
				switch (response.Type)
				{
					case oilinkmessages.ToClient.Types.Type.Pulsemessage:
						//Ignore the pulse messages, we only use them to update the time last received
						//respond with an ack
						OILinkMonitor.Pulse();
						OILogMessage logmsg = new OILogMessage(m_ConversionId, string.Format("Pulse - NumPulsesCollected {0}", response.PulseMessageInfo.NumPulsesCollected));
						OutsideInGlobals.Logger?.LogInformation(string.Format("Pulse - NumPulsesCollected {0}", response.PulseMessageInfo.NumPulsesCollected), logmsg);
						// Each housekeeping message is acknowledged with the specific
						// acknowledgment type as the message id, wrapped in an Acknowledge
						// message.
						SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgepulse);
						break;

					case oilinkmessages.ToClient.Types.Type.Logmessage:
						//Output to the current log
						HandleLogMessage(response.LogMessageInfo);
						SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgelogmessage);
						break;

					case oilinkmessages.ToClient.Types.Type.Metricsmessage:
						//Output to the current log
						HandleMetricsMessage(response.MetricsMessageInfo);
						SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgemetricsmessage);
						break;

					case oilinkmessages.ToClient.Types.Type.Iodata:
						// With an empty map the message is skipped and its data bytes are not
						// read. Otherwise the bytes that follow the message are written with
						// position 0, and the metrics byte count grows. Unlike the other IO cases,
						// no acknowledgment is sent for Iodata.
						if (m_fileslist.Count > 0)
						{
							DebugPrint("   received " + response.IoData.Count.ToString() + " bytes from ioId " + response.IoData.IoId.ToString());
							oilinkmessages.IOData ioData = response.IoData;
							// Here's how this works:  Someone sends us a message that says here are X bytes of data.  We receive X bytes in
							// one method call.  We then find the ioId associated with the OutsideIn file in the fileslist array.  Now, we
							// just write the data to that file.
							IOILinkByteBuffer bbuf = ReadBytes(ioData.Count);

							// The indexer throws KeyNotFoundException when the id is not
							// registered.
							m_fileslist[ioData.IoId].writeAt(0, bbuf);
							if (_oiLinkMetricsData != null)
							{
								_oiLinkMetricsData.OutputBytesWritten += response.IoData.Count;
							}
						}
						// Lastly, we don't send a confirmation packet back to OutsideIn.
						break;

					case oilinkmessages.ToClient.Types.Type.Ioopen:
						oilinkmessages.JustIoId justIoId = response.JustIoId;
						if (m_fileslist.ContainsKey(justIoId.IoId))
						{
							// An unknown id throws before any acknowledgment is sent, so the child
							// never gets one.
							m_fileslist[justIoId.IoId].Open();
						}
						else
						{
							throw new Exception("IO id of " + justIoId.IoId + " is invalid");
						}
						SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgeiodatastream);
						break;

					case oilinkmessages.ToClient.Types.Type.Iodataeof:
						if (m_fileslist.Count > 0)
						{
							oilinkmessages.IODataEof io_eof = response.IoDataEof;
							// Only writable entries count as created files, and those with size 0
							// are also counted as zero-byte files. Reads of sources that end are
							// not counted.
							if (_oiLinkMetricsData !=null && m_fileslist[io_eof.IoId].canWrite())
							{
								if (m_fileslist[io_eof.IoId].getSize() == 0)
								{
									_oiLinkMetricsData.NumZeroByteFilesCreated++;
								}
								_oiLinkMetricsData.NumFilesCreated++;
							}
							//This will release any locks as well (See SynchronizedBasicIO)
							m_fileslist[io_eof.IoId].close();
							// Removing the id after closing means a later message for the same id
							// finds no entry.
							m_fileslist.Remove(io_eof.IoId);
							SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgeiodata);
						}
						break;

					case oilinkmessages.ToClient.Types.Type.Iowritebytes:
						// This will be similar to above, but we write to a random access file instead of the
						// writing to a sink
						if (m_fileslist.Count > 0 && m_fileslist.ContainsKey(response.IoWriteBytes.IoId))
						{
							// The data bytes follow the message. They are added to the output hash
							// in arrival order before being written at the given position, and the
							// write is then acknowledged.
							DebugPrint("   received " + response.IoWriteBytes.Count + " bytes for position " + response.IoWriteBytes.Position + " to ioId " + response.IoWriteBytes.IoId);
							IOILinkByteBuffer bbuf = ReadBytes(response.IoWriteBytes.Count);

							if (_oiLinkMetricsData != null)
							{
								_oiLinkMetricsData.OutputBytesWritten += response.IoWriteBytes.Count;
								_oiLinkMetricsData.UpdateHashBlock(bbuf.Buffer, response.IoWriteBytes.Count);
							}

							m_fileslist[response.IoWriteBytes.IoId].writeAt(response.IoWriteBytes.Position, bbuf);

							SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgeiodataresult);
						}
						else
						{
							throw new Exception("IO id of " + response.IoWriteBytes.IoId + " is invalid");
						}
						break;

					case oilinkmessages.ToClient.Types.Type.Ioreadbytes:
						// Each of these responders sends its own reply message, so no extra
						// acknowledgment is sent here.
						respondToRead(response.IoReadBytes);
						break;

					case oilinkmessages.ToClient.Types.Type.Iogetfilesize:
						respondToGetFileSize(response.JustIoId);
						break;

					case oilinkmessages.ToClient.Types.Type.Iogetmemmapfileinfo:
						respondToGetMemMapInfo(response.JustIoId);
						break;

					case oilinkmessages.ToClient.Types.Type.Iogetfileinfo:
						respondToGetFileInfo( response.JustIoId);
						break;

					case oilinkmessages.ToClient.Types.Type.Newfileinfocallback:
						handleNewFileInfo(response.NewFileInfoCallback);
						break;
					case oilinkmessages.ToClient.Types.Type.Createnewfilecallback:
						respondToCreateNewFile(response.CreateNewFileCallback);
						break;
					case oilinkmessages.ToClient.Types.Type.Createnewtempfilecallback:
						respondToCreateTempFile();
						break;
					case oilinkmessages.ToClient.Types.Type.Openfilecallback:
						respondToOpenFile(response.OpenFileCallback);
						break;
					case oilinkmessages.ToClient.Types.Type.Errorresponse:
						// handleErrorMessage always throws, so an Errorresponse ends the wait and
						// the calling API method raises OILinkErrorCodeException.
						handleErrorMessage(response.ErrorResponse, callingMethod);
						break;
					case oilinkmessages.ToClient.Types.Type.Newpagecallback:
						respondToNewPage(response.NewPageCallback);
						break;
					case oilinkmessages.ToClient.Types.Type.Pageinfocallback:
						respondToPageInfo(response.PageInfoCallback);
						break;
					default:
						throw new OILinkException("waitForMessage received unexpected message -" 
											+  response.Type.ToString());
				}
			}
			DebugPrint("waitForMessage ENDS");
			return (response);
		}

		// Holds a string representing a log message and a count of how many times the message was logged
		private Dictionary<OILinkLogMessage, int> _LoggedMessagesHistogram = new Dictionary<OILinkLogMessage, int>();

		//The cap for each unique log/metrics messages received
		const int LOG_MESSAGE_CAP = 10;

		/// <summary>
		/// Copies a key and value into _Metrics according to the declared data type. Long values
		/// come from the IntData field. Unknown types are dropped, and nothing happens when no
		/// metrics handler is set.
		/// </summary>
		private void HandleMetricsMessage(MetricsMessageInfo metricsMessageInfo)
		{
		//Handling metrics messages
		if (_Metrics != null)
				{
					
			switch (metricsMessageInfo.Datatype)
					{
						case oilinkmessages.MetricsMessageInfo.Types.DataType.String:
							_Metrics.SetMetric(metricsMessageInfo.Keyname, metricsMessageInfo.StringData);
							break;

						case oilinkmessages.MetricsMessageInfo.Types.DataType.Float:
							_Metrics.SetMetric(metricsMessageInfo.Keyname, metricsMessageInfo.FloatData);
							break;

						case oilinkmessages.MetricsMessageInfo.Types.DataType.Bool:
							_Metrics.SetMetric(metricsMessageInfo.Keyname, metricsMessageInfo.BoolData);
							break;

						case oilinkmessages.MetricsMessageInfo.Types.DataType.Long:
							_Metrics.SetMetric(metricsMessageInfo.Keyname, metricsMessageInfo.IntData);
							break;

						default:
							break;
					}
				}
		}

		//Abstract this our so we can track the number of instances of each log message
		private void OutputLogMessage(OILinkLogMessage logmsg)
		{

			// Routes the message to the logger method for its level. LlMetrics is not logged at
			// all; its text becomes a custom metric instead.
			switch (logmsg.GetMessageLevel())
			{
				case LogMessageInfo.Types.LogLevel.LlVerbose:
					OutsideInGlobals.Logger?.LogVerbose(" {@OILogMsg}  ", logmsg);
					break;

				case LogMessageInfo.Types.LogLevel.LlDebug:
					OutsideInGlobals.Logger?.LogDebug(" {@OILogMsg}  ", logmsg);
					break;

				case LogMessageInfo.Types.LogLevel.LlInfo:
					OutsideInGlobals.Logger?.LogInformation(" {@OILogMsg}  ", logmsg);
					break;

				case LogMessageInfo.Types.LogLevel.LlWarning:
					OutsideInGlobals.Logger?.LogWarning(" {@OILogMsg}  ", logmsg);
					break;

				case LogMessageInfo.Types.LogLevel.LlError:
					OutsideInGlobals.Logger?.LogError(" {@OILogMsg}  ", logmsg);
					break;

				case LogMessageInfo.Types.LogLevel.LlFatal:
					OutsideInGlobals.Logger?.LogFatal(" {@OILogMsg}  ", logmsg);
					break;

				case LogMessageInfo.Types.LogLevel.LlMetrics:
					_oiLinkMetricsData?.AddCustomMetric(logmsg.Message);
					break;
				default:
					break;

			}
		}

		void HandleLogMessage(LogMessageInfo logMessageInfo)
		{
			// The histogram is keyed by OILinkLogMessage, so identical messages share one counter.
			// Warning, error and fatal messages are held back once their count passes
			// LOG_MESSAGE_CAP (10). For example, the same warning sent 12 times is logged 10
			// times; the 11th and 12th are held back, and OutputLogMessages later logs it once
			// with Count 12. Verbose, debug and info messages are counted but never held back.
			OILinkLogMessage RcvdLogMessage = new OILinkLogMessage(m_ConversionId, logMessageInfo);

			bool bSupressMessage = false;
			if (!_LoggedMessagesHistogram.ContainsKey(RcvdLogMessage))
			{
				_LoggedMessagesHistogram[RcvdLogMessage] = 0;
			}

			RcvdLogMessage.Count = ++_LoggedMessagesHistogram[RcvdLogMessage];

			switch (RcvdLogMessage.GetMessageLevel())
			{
			case LogMessageInfo.Types.LogLevel.LlVerbose:
			case LogMessageInfo.Types.LogLevel.LlDebug:
			case LogMessageInfo.Types.LogLevel.LlInfo:
				{ }
				break;
			case LogMessageInfo.Types.LogLevel.LlWarning:
			case LogMessageInfo.Types.LogLevel.LlError:
			case LogMessageInfo.Types.LogLevel.LlFatal:
				{
					bSupressMessage = RcvdLogMessage.Count > LOG_MESSAGE_CAP;
				}
				break;
			case LogMessageInfo.Types.LogLevel.LlMetrics:
				{ }
				break;
			}

			//If we breached the cap, we don't want to spit it out to the legacy log
			if(!bSupressMessage)
			{
				OutputLogMessage(RcvdLogMessage);
			}
		}

		/// <summary>
		/// Outputs the log messages that exceeded the cap, with their counts, and clears the collected messages.
		/// </summary>
		void OutputLogMessages()
		{
			// Logs once, with its final count, each message whose count passed the cap. This
			// includes verbose, debug and info messages, which were already logged each time they
			// arrived. Each capped warning, error or fatal message also becomes a metric such as
			// "oi.capped_log_1" with the value "text(12)". The counter restarts at 1 on every
			// call.
			MetricsMessageInfo metricsInfo = new MetricsMessageInfo();
			int cappedLogCtr = 0;
			foreach (OILinkLogMessage RcvdLogMessage in _LoggedMessagesHistogram.Keys)
			{
				int count = _LoggedMessagesHistogram[RcvdLogMessage];
				if (count > LOG_MESSAGE_CAP)
				{
					//Set the count on the message
					RcvdLogMessage.Count = count;

					OutputLogMessage(RcvdLogMessage);

					switch (RcvdLogMessage.GetMessageLevel())
					{
						case LogMessageInfo.Types.LogLevel.LlVerbose:
						case LogMessageInfo.Types.LogLevel.LlDebug:
						case LogMessageInfo.Types.LogLevel.LlInfo:
							{ }
							break;
						case LogMessageInfo.Types.LogLevel.LlWarning:
						case LogMessageInfo.Types.LogLevel.LlError:
						case LogMessageInfo.Types.LogLevel.LlFatal:
							{
								cappedLogCtr++;

								//Output a metrics entry
								metricsInfo.Keyname = string.Format("oi.capped_log_{0}", cappedLogCtr);
								// One MetricsMessageInfo object is reused for each metric; this
								// holds because HandleMetricsMessage copies the values out before
								// the next iteration changes them.
								metricsInfo.Datatype = oilinkmessages.MetricsMessageInfo.Types.DataType.String;
								metricsInfo.StringData = string.Format("{0}({1})", RcvdLogMessage.Message, RcvdLogMessage.Count);
								HandleMetricsMessage(metricsInfo);
							}
							break;
						case LogMessageInfo.Types.LogLevel.LlMetrics:
							{ }
							break;
					}

				}
			}

			// Clears all counts, including those below the cap, so counting starts again from
			// zero.
			_LoggedMessagesHistogram.Clear();
		}

		void SendAcknowledgementMessage(int id)
		{
			// id is the numeric ToNative type of the specific acknowledgment. It is carried inside
			// a generic Acknowledge message so that the child can match the acknowledgment to its
			// request.
			oilinkmessages.ToNative ack = new oilinkmessages.ToNative();
			ack.Type = oilinkmessages.ToNative.Types.Type.Acknowledge;
			ack.AcknowledgeData = new oilinkmessages.AcknowledgeData();
			ack.AcknowledgeData.MessageId = id;
			sendPBMessage(ack);
		}

		void handleErrorMessage(oilinkmessages.ErrorResponse err, String callingMethod)
		{
			// For code 65537 the Process reference is dropped. After that, isAlive reports false,
			// endProcess returns at once, and readSMMessage returns null when no valid message is
			// waiting.
			if (err.Code == 65537)
			{
				//There was an uncaught exception in OILINK
				//This may shut down the process..
				DebugPrint("Uncaught exception in OILINK, OILINK is exiting");
				m_nativeProcess = null;
			}

			OILinkSccErr errCd = OILinkSccErr.forId(err.Code);

			//Log the failure
			if (_Metrics != null)
			{
				_Metrics.SetMetric(OIMetricElements.ProcessExitCode, err.Code)
					.SetMetric(OIMetricElements.Message, errCd.getDescription());
			}

			// Always throws. The message combines the child's text, the description for the code
			// and the raw code, for example "OI <text> - <description> [n]".
			throw new OILinkErrorCodeException("OI " + err.Message + " - " + errCd + " [" + err.Code + "]", errCd);
		}

		/**
		 * OILINK extension for Exporter 
		 */
		public IOIHandle EXOpenExport(IOIHandle hdoc, IFileFormat outputFormat, FileInfo sink, IOILinkCallback callback)
		{
			// Wraps the FileInfo as a writable sink, passes IsUsingStreams false so the sink is
			// marked as a file, and delegates.
			return (EXOpenExport(hdoc, outputFormat, new FileToBasicIO(sink, true), callback, false));
		}

		/// <summary>
		/// Opens an exporter object. 
		/// </summary>
		/// <param name="hdoc">The document object to export.</param>
		/// <param name="outputFormat">An IFileFormat describing the file format of the output sink</param>
		/// <param name="sink">The file, buffers, or stream for the destination document. Note that the file/stream/buffers must not be closed until after the open/render/close.</param>
		/// <param name="callback">A call back to handle any call backs that might be needed. This can be null.</param>
		/// <param name="IsUsingStreams">If true the content of 'sink' will be written via the IOILinkCallback 'writeBytes' method </param>
		/// <returns>A handle for the export object.</returns>
		public IOIHandle EXOpenExport(IOIHandle hdoc, IFileFormat outputFormat, IBasicIO sink, IOILinkCallback callback, Boolean IsUsingStreams)
		{
			DebugPrint("EXOpenExport BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("EXOpenExport called with hdoc == null");
			}

			// The sink is dereferenced here without a null check; its directory becomes the output
			// directory returned by getOutputDirectory.
			FileInfo fileInfo = sink.getUnderlyingFile();
			if (fileInfo != null)
			{
				m_outputDirectory = new DirectoryInfo(Path.GetDirectoryName(fileInfo.FullName));
			}

			// The chosen callback stays in effect after this export until another EXOpenExport or
			// SetCallback call replaces it.
			if (callback == null)
			{
				m_callback = m_defaultcallback;
			}
			else
			{
				m_callback = callback;
			}

			int bufferId = m_MaxFileID++;
			m_fileslist.Add(bufferId, sink);
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Exopenexport;

			oilinkmessages.EXOpenExport request = new oilinkmessages.EXOpenExport();
			request.Handle = hdoc.handle;
			request.Format = outputFormat.GetId();
			request.IoId = bufferId;
			// IsUsingStreams only selects the IoType the child is told; the sink is registered in
			// m_fileslist the same way in both cases.
			request.IoType = IsUsingStreams ? oilinkmessages.IOType.Iostream : oilinkmessages.IOType.Iofile;
			toNative.ExOpenExport = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Exopenexportresponse, "EXOpenExport");

			DebugPrint("EXOpenExport END");

			return (new OIHandle(response.JustHandle.Handle));
		}

		public OutsideIn.IExportStatus EXRunExport(IOIHandle hexport)
		{
			return EXRunExport(hexport, false);
		}

		/**
		 *  Runs the exporter until the export has completed.
		 *  Returns with OK to indicate the session is complete.
		 *  @param hexport document object.
		 *  @param runToCompletionAndClose If true, the handle will automatically be closed.
		 *  @return null if 'runToCompletionAndClose' or 'ExportStatus'
		 */
		public OutsideIn.IExportStatus EXRunExport(IOIHandle hexport, Boolean runToCompletionAndClose)
		{
			// With runToCompletionAndClose true, the request is sent and null is returned without
			// reading any reply. Callbacks and replies the child sends for it are then read by the
			// next waitForMessage call. Otherwise, waiting for Exrunexportresponse serves every IO
			// and file callback of the export before the status is wrapped and returned.
			DebugPrint("EXRunExport BEGIN");
			if (hexport == null)
			{
				throw new OILinkException("EXRunExport called with hexport == null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Exrunexport;
			oilinkmessages.EXRunExport request = new oilinkmessages.EXRunExport();
			request.Handle = hexport.handle;
			request.RunAndClose = runToCompletionAndClose;
			toNative.ExRunExport = request;
			sendPBMessage(toNative);
			oilinkmessages.ToClient response = null;
			if (!runToCompletionAndClose)
			{
				response = waitForMessage(ToClient.Types.Type.Exrunexportresponse, "EXRunExport");
			}

			DebugPrint("EXRunExport END");

			ExportStatusResponse exportStatus = null;

			if (response != null) { exportStatus = new ExportStatusResponse(response.ExRunExportResponse); }

			return exportStatus;
		}

		public Task EXCloseExportAsync(IOIHandle hexport)
		{
			// Always throws; only the synchronous close is available here.
			throw new NotImplementedException("Async methods are not supported in Local Exporter");
		}

		public void EXCloseExport(IOIHandle hexport)
		{
			// After the Ok reply, the output directory is cleared and the metrics output hash is
			// finalized from the bytes hashed during Iowritebytes.
			DebugPrint("EXCloseExport BEGIN");
			if (hexport == null)
			{
				throw new OILinkException("EXCloseExport called with hexport == null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Excloseexport;
			oilinkmessages.JustHandle request = new oilinkmessages.JustHandle();
			request.Handle = hexport.handle;
			toNative.JustHandle = request;
			sendPBMessage(toNative);
			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "EXCloseExport");
			m_outputDirectory = null;

			_oiLinkMetricsData?.SetOutputHash();

			DebugPrint("EXCloseExport END");
		}

		/// <summary>
		/// Opens the nth sub document in a container type of document.
		/// </summary>
		/// <param name="hdoc">A handle to the containing document, previously opened by the project. Up to the caller to check returned handle for null</param>
		/// <param name="id">Index of sub document</param>
		/// <param name="flags"></param>
		/// <returns>IOIHandle of the subdocument</returns>
		public IOIHandle DAOpenSubdocumentById(IOIHandle hdoc, int id, int flags)
		{
			// Prints to the console when m_printDebug is set, instead of using DebugPrint. The
			// reply carries the sub-document's handle.
			if (m_printDebug)
			{
				System.Console.WriteLine("DAOpenSubdocumentById BEGIN");
			}
			if (hdoc == null)
			{
				throw new OILinkException("DAOpenSubdocumentById called with hdoc == null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daopensubdocumentbyid;

			oilinkmessages.DAOpenSubdocumentById request = new oilinkmessages.DAOpenSubdocumentById();
			request.Handle = hdoc.handle;
			request.Id = id;
			request.Flags = flags;
			toNative.DaOpenSubdocumentById = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Daopensubdocumentbyidresponse, "DAOpenSubdocumentById");

			if (m_printDebug)
			{
				System.Console.WriteLine("DAOpenSubdocumentById END");
			}

			return (new OIHandle(response.JustHandle.Handle));
		}

		public void DASaveInputObject(IOIHandle hdoc, FileInfo sink)
		{
			// Wraps the FileInfo as a writable sink and delegates.
			DASaveInputObject(hdoc, new FileToBasicIO(sink, true));
		}

		public void DASaveInputObject(IOIHandle hdoc, IBasicIO sink)
		{
			// Registers the sink under a new id; while waiting for Ok, the child writes the saved
			// object through Iodata or Iowritebytes callbacks.
			DebugPrint("DASaveInputObject BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASaveInputObject called with hdoc == null");
			}
			int bufferId = m_MaxFileID++;
			m_fileslist.Add(bufferId, sink);

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasaveinputobject;
			oilinkmessages.DASaveInputObject request = new oilinkmessages.DASaveInputObject();
			request.Handle = hdoc.handle;
			request.IoId = bufferId;
			toNative.DaSaveInputObject = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASaveInputObject");
		}

		public IGetTreeResponse DAGetTree(IOIHandle hdoc)
		{
			// A single round trip; the reply is wrapped in GetTreeResponse.
			DebugPrint("DAGetTree BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DAGetTree called with hdoc == null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dagettree;
			oilinkmessages.JustHandle request = new oilinkmessages.JustHandle();
			request.Handle = hdoc.handle;
			toNative.JustHandle = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Dagettreeresponse, "DAGetTree");
			DebugPrint("DAGetTree END");

			return (new GetTreeResponse(response.DaGetTreeResponse));
		}

		public ITreeNode DASaveTreeRecord(IOIHandle hdoc, int index, FileInfo sink)
		{
			// These wrappers wrap the FileInfo as a writable sink and pick the index form or the
			// flags/data form.
			return DASaveTreeRecord(hdoc, index, new FileToBasicIO(sink, true));
		}

		public ITreeNode DASaveTreeRecord(IOIHandle hdoc, int flags, int data1, int data2, FileInfo sink)
		{
			return DASaveTreeRecord(hdoc, flags, data1, data2, new FileToBasicIO(sink, true));
		}

		public ITreeNode DASaveTreeRecord(IOIHandle hdoc, int index, IBasicIO sink)
		{
			// Index form: IsRandom false with Record set. The child writes the record into the
			// newly registered sink during the wait, and the Ok reply carries the node
			// description.
			DebugPrint("DASaveTreeRecord BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASaveTreeRecord called with hdoc == null");
			}
			if (sink == null)
			{
				throw new OILinkException("DASaveTreeRecord called with sink == null");
			}

			int bufferId = m_MaxFileID++;
			m_fileslist.Add(bufferId, sink);


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasavetreerecord;
			oilinkmessages.DASaveTreeRecord request = new oilinkmessages.DASaveTreeRecord();
			request.Handle = hdoc.handle;
			request.IsRandom = false;
			request.Record = index;
			request.IoId = bufferId;
			toNative.DaSaveTreeRecord = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASaveTreeRecord");
			DebugPrint("DASaveTreeRecord END");

			return (new TreeNode(response.DaTreeNode));
		}

		public ITreeNode DASaveTreeRecord(IOIHandle hdoc, int flags, int data1, int data2, IBasicIO sink)
		{
			// Random form: IsRandom true with flags, data1 and data2 in place of an index.
			// Otherwise it works like the index form.
			DebugPrint("DASaveTreeRecord BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASaveTreeRecord called with hdoc == null");
			}
			if (sink == null)
			{
				throw new OILinkException("DASaveTreeRecord called with sink == null");
			}

			int bufferId = m_MaxFileID++;
			m_fileslist.Add(bufferId, sink);


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasavetreerecord;
			oilinkmessages.DASaveTreeRecord request = new oilinkmessages.DASaveTreeRecord();
			request.Handle = hdoc.handle;
			request.IsRandom = true;
			request.Flags = flags;
			request.Data1 = data1;
			request.Data2 = data2;
			request.IoId = bufferId;
			toNative.DaSaveTreeRecord = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASaveTreeRecord");
			DebugPrint("DASaveTreeRecord END");

			return (new TreeNode(response.DaTreeNode));
		}

		public IOIHandle DAOpenTreeRecord(IOIHandle hdoc, int index)
		{
			// Rejects negative indexes before sending. The reply carries the handle of the opened
			// record.
			DebugPrint("DAOpenTreeRecord BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASaveTreeRecord called with hdoc == null");
			}
			if (index < 0)
			{
				throw new OILinkException("DASaveTreeRecord called with index < 0");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daopentreerecord;
			oilinkmessages.DAOpenTreeRecord request = new oilinkmessages.DAOpenTreeRecord();
			request.Handle = hdoc.handle;
			request.IsRandom = false;
			request.Record = index;
			toNative.DaOpenTreeRecord = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Daopentreerecordresponse, "DAOpenTreeRecord");
			DebugPrint("DAOpenTreeRecord END");
			return (new OIHandle(response.JustHandle.Handle));
		}

		public IOIHandle DAOpenTreeRecord(IOIHandle hdoc, int flags, int data1, int data2)
		{
			// Random form of the record open; it sends flags and the two data values without a
			// range check.
			DebugPrint("DAOpenTreeRecord BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASaveTreeRecord called with hdoc == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daopentreerecord;
			oilinkmessages.DAOpenTreeRecord request = new oilinkmessages.DAOpenTreeRecord();
			request.Handle = hdoc.handle;
			request.IsRandom = true;
			request.Flags = flags;
			request.Data1 = data1;
			request.Data2 = data2;
			toNative.DaOpenTreeRecord = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Daopentreerecordresponse, "DAOpenTreeRecord");
			DebugPrint("DAOpenTreeRecord END");
			return (new OIHandle(response.JustHandle.Handle));
		}

		public void DACloseTreeRecord(IOIHandle handle)
		{
			// The caller passes the handle returned by DAOpenTreeRecord; the reply is a plain Ok.
			DebugPrint("DACloseTreeRecord BEGIN");
			if (handle == null)
			{
				throw new OILinkException("DACloseTreeRecord called with handle == null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daclosetreerecord;
			oilinkmessages.JustHandle request = new oilinkmessages.JustHandle();
			request.Handle = handle.handle;
			toNative.JustHandle = request;
			sendPBMessage(toNative);
			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DACloseTreeRecord");
			DebugPrint("DACloseTreeRecord END");
		}

		public IObjectInfo DAGetObjectInfo(IOIHandle objecthandle)
		{
			// A single round trip; the reply is wrapped in GetObjectInfoResponse.
			DebugPrint("DAGetObjectInfo BEGIN");
			if (objecthandle == null)
			{
				throw new OILinkException("object parameter may not be null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dagetobjectinfo;
			oilinkmessages.JustHandle request = new oilinkmessages.JustHandle();
			request.Handle = objecthandle.handle;
			toNative.JustHandle = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Dagetobjectinforesponse, "DAGetObjectInfo");
			DebugPrint("DAGetObjectInfo END");
			return (new GetObjectInfoResponse(response.DaGetObjectInfoResponse));
		}

		public IOIHandle DAOpenDocumentObject(IOIHandle parent, long type, long data1, long data2, long data3, long data4)
		{
			// Waits for Daopendocumentresponse, the same reply type as DAOpenDocument, and returns
			// the handle it carries.
			DebugPrint("DAOpenDocumentObject BEGIN");
			if (parent == null)
			{
				throw new OILinkException("parent parameter may not be null");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Daopendocumentobject;
			oilinkmessages.DAOpenDocumentObject request = new oilinkmessages.DAOpenDocumentObject();
			request.Parent = parent.handle;
			request.Type = type;
			request.Data1 = data1;
			request.Data2 = data2;
			request.Data3 = data3;
			request.Data4 = data4;
			toNative.DaOpenDocumentObject = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Daopendocumentresponse, "DAOpenDocumentObject");
			DebugPrint("DAOpenDocumentObject END");
			return (new OIHandle(response.JustHandle.Handle));
		}

		internal DirectoryInfo getOutputDirectory()
		{
			return m_outputDirectory;
		}

		public DirectoryInfo getInputDirectory()
		{
			return m_inputDirectory;
		}

		public DirectoryInfo getTemplateDirectory()
		{
			return m_templateDirectory;
		}

		public void SetHiliteStampImages(IOIHandle handle, List<IStampImage> stamps)
		{
			// A Uri stamp sends its original URI string. Any other stamp registers its file
			// through GetIoIdForFile, so the child can read the image by id during the wait in the
			// private overload.
			if (handle == null)
			{
				throw new OILinkException("SetHiliteStampImages called with handle == null");
			}

			if (stamps == null)
			{
				throw new OILinkException("SetHiliteStampImages called with images == null");
			}

			List<oilinkmessages.HiliteStampImage> getOIStampImages = new List<oilinkmessages.HiliteStampImage>();

			foreach (IStampImage stamp in stamps)
			{
				var oiStamp = new oilinkmessages.HiliteStampImage();
				oiStamp.StampName = stamp.Name;
				if (stamp.SourceType == StampImageSourceType.Uri)
				{
					oiStamp.Url = stamp.StampUri.OriginalString;
					oiStamp.Type = oilinkmessages.HiliteStampImage.Types.HiliteStampImageType.Url;
				}
				else
				{
					oiStamp.IoId = GetIoIdForFile(stamp.StampFileInfo);
					oiStamp.Type = oilinkmessages.HiliteStampImage.Types.HiliteStampImageType.File;
				}
				getOIStampImages.Add(oiStamp);
			}

			SetHiliteStampImages(handle, getOIStampImages);
		}

		private void SetHiliteStampImages(IOIHandle handle, List<oilinkmessages.HiliteStampImage> images)
		{
			// Sends the whole converted list in one message and waits for Ok.
			DebugPrint("SetHiliteStampImages BEGIN");
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Sethilitestampimages;
			oilinkmessages.HiliteStampImages request = new oilinkmessages.HiliteStampImages();
			request.Handle = handle.handle;
			request.ImageList.Add(images);
			toNative.HiliteStampImages = request;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "SetHiliteStampImages");
			DebugPrint("SetHiliteStampImages END");
		}


		public void SetHilites(IOIHandle handle, List<IHighlightData> hilites)
		{
			// Converts each highlight into its protobuf form. A HiliteType not covered by the
			// switch leaves Type unset. The comment and the properties are copied only when
			// present.
			List<Hilite> getOIHilites = new List<Hilite>();

			foreach (IHighlightData highlightData in hilites)
			{
				var oiHilite = new Hilite();
				switch (highlightData.HiliteType)
				{
					case HighlightType.Text:
						oiHilite.Type = Hilite.Types.HiliteType.Text;
						oiHilite.Text = GetHiliteTextGPBData(highlightData.Annotation);
						break;
					case HighlightType.Area:
						oiHilite.Type = Hilite.Types.HiliteType.Area;
						oiHilite.Area = GetHiliteAreaGPBData(highlightData.Annotation);
						break;
					case HighlightType.Stamp:
						oiHilite.Type = Hilite.Types.HiliteType.Stamp;
						oiHilite.Stamp = GetHiliteStampGPBData(highlightData.Annotation);
						break;
				}

				if (highlightData.Comment != null)
				{
					oiHilite.CommentText = highlightData.Comment;
				}

				if (highlightData.Properties != null)
				{
					foreach (string propertyName in highlightData.Properties.Keys)
					{
						var oiHiliteProperty = new HiliteProperty();
						oiHiliteProperty.Name = propertyName;
						oiHiliteProperty.Value = highlightData.Properties[propertyName];
						oiHilite.Properties.Add(oiHiliteProperty);
					}
				}

				getOIHilites.Add(oiHilite);
			}

			SetHilites(handle, getOIHilites);
		}

		private HiliteText GetHiliteTextGPBData(OutsideIn.Annotations.Annotation annotation)
		{
			// The cast throws InvalidCastException when the annotation is not a
			// HighlightTextAnnotation. Each color is sent only when set, and each character
			// attribute only when its mask bit is set.
			HighlightTextAnnotation highText = (HighlightTextAnnotation)annotation;

			HiliteText hilitetext = new HiliteText();
			hilitetext.StartACC = highText.StartCharCount;
			hilitetext.EndACC = highText.EndCharCount;

			if (highText.ForegroundColor != null)
			{
				hilitetext.ForegroundColor = GetColorGPBData(highText.ForegroundColor);
			}

			if (highText.BackgroundColor != null)
			{
				hilitetext.BackgroundColor = GetColorGPBData(highText.BackgroundColor);
			}

			SetCharAttrWithMask(value => hilitetext.CharBold = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Bold);

			SetCharAttrWithMask(value => hilitetext.CharCaps = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Caps);

			SetCharAttrWithMask(value => hilitetext.CharDotUnderline = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.DottedUnderline);

			SetCharAttrWithMask(value => hilitetext.CharDoubleUnderline = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.DoubleUnderline);

			SetCharAttrWithMask(value => hilitetext.CharItalic = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Italic);

			SetCharAttrWithMask(value => hilitetext.CharOutline = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Outline);

			SetCharAttrWithMask(value => hilitetext.CharShadow = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Shadow);

			SetCharAttrWithMask(value => hilitetext.CharSmallcaps = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.SmallCaps);

			SetCharAttrWithMask(value => hilitetext.CharStrikeout = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.StrikeOut);

			SetCharAttrWithMask(value => hilitetext.CharSubscript = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Subscript);

			SetCharAttrWithMask(value => hilitetext.CharSuperscript = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Superscript);

			SetCharAttrWithMask(value => hilitetext.CharUnderline = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.Underline);

			SetCharAttrWithMask(value => hilitetext.CharWordUnderline = value, highText.CharAttrs, highText.CharMask,
				OutsideIn.Annotations.CharAttributeValues.WordUnderline);

			return hilitetext;
		}

		private void SetCharAttrWithMask(Action<Boolean> setMethod,
			OutsideIn.Annotations.CharAttributeValues CharAttrs,
			OutsideIn.Annotations.CharAttributeValues CharMask,
			OutsideIn.Annotations.CharAttributeValues oitCharAttributes)
		{
			// The attribute is set only when its bit is in the mask, and the value is whether that
			// bit is also in the attributes. Example: with mask Bold|Italic and attrs Bold,
			// CharBold becomes true, CharItalic becomes false, and CharUnderline is left unset.
			if ((CharMask & oitCharAttributes) == oitCharAttributes)
			{
				setMethod((CharAttrs & oitCharAttributes) == oitCharAttributes);
			}
		}

		private HiliteStamp GetHiliteStampGPBData(OutsideIn.Annotations.Annotation annotation)
		{
			// Copies the common geometry, opacity and stamp name. Cells, Pixels and Twips each map
			// to their unit; any other unit or size mode leaves the field unset.
			StampAnnotation stampAnnot = (StampAnnotation)annotation;

			HiliteStamp hilitestamp = new HiliteStamp();
			hilitestamp.UserData = annotation.UserId;
			hilitestamp.Top = annotation.Top;
			hilitestamp.Left = annotation.Left;
			hilitestamp.Width = annotation.Width;
			hilitestamp.Height = annotation.Height;
			hilitestamp.Section = annotation.SectionIndex;

			switch (annotation.Units)
			{
				case OutsideIn.Annotations.Annotation.UnitTypeValue.Cells:
					hilitestamp.Units = HiliteUnits.Cells;
					break;
				case OutsideIn.Annotations.Annotation.UnitTypeValue.Pixels:
					hilitestamp.Units = HiliteUnits.Pixels;
					break;
				case OutsideIn.Annotations.Annotation.UnitTypeValue.Twips:
					hilitestamp.Units = HiliteUnits.Twips;
					break;
			}

			hilitestamp.Opacity = annotation.Opacity;

			switch (stampAnnot.SizeMode)
			{
				case OutsideIn.Annotations.StampAnnotation.SizingMethodValue.Fit:
					hilitestamp.SizeMode = HiliteStamp.Types.HiliteStampSizeMode.Fit;
					break;
				case OutsideIn.Annotations.StampAnnotation.SizingMethodValue.Source:
					hilitestamp.SizeMode = HiliteStamp.Types.HiliteStampSizeMode.Source;
					break;
				case OutsideIn.Annotations.StampAnnotation.SizingMethodValue.Stretch:
					hilitestamp.SizeMode = HiliteStamp.Types.HiliteStampSizeMode.Stretch;
					break;
			}

			hilitestamp.StampName = stampAnnot.StampName;

			return hilitestamp;
		}

		private Color GetColorGPBData(OutsideIn.ColorInfo color)
		{
			// Copies the three channels as they are, with no range conversion.
			var oiColor = new Color();
			oiColor.Red = color.Red;
			oiColor.Green = color.Green;
			oiColor.Blue = color.Blue;

			return oiColor;
		}

		private HiliteArea GetHiliteAreaGPBData(OutsideIn.Annotations.Annotation annotation)
		{
			// Maps Pixels and Twips, and leaves Units unset for Cells or any other value. The fill
			// color and all four borders are read without null checks, and each border contributes
			// a color and a thickness.
			HighlightAreaAnnotation highArea = (HighlightAreaAnnotation)annotation;

			HiliteArea hiliteArea = new HiliteArea();
			hiliteArea.UserData = annotation.UserId;
			hiliteArea.Top = annotation.Top;
			hiliteArea.Left = annotation.Left;
			hiliteArea.Width = annotation.Width;
			hiliteArea.Height = annotation.Height;
			hiliteArea.Section = annotation.SectionIndex;

			switch (annotation.Units)
			{
				case OutsideIn.Annotations.Annotation.UnitTypeValue.Pixels:
					hiliteArea.Units = HiliteUnits.Pixels;
					break;
				case OutsideIn.Annotations.Annotation.UnitTypeValue.Twips:
					hiliteArea.Units = HiliteUnits.Twips;
					break;
				case OutsideIn.Annotations.Annotation.UnitTypeValue.Cells:
				default:
					break;
			}

			hiliteArea.FillOpacity = annotation.Opacity;
			hiliteArea.FillColor = GetColorGPBData(highArea.FillColor);

			switch (highArea.BorderStyle)
			{
				case HighlightAreaAnnotation.BorderStyleValue.None:
					hiliteArea.BorderStyle = HiliteArea.Types.HiliteAreaBorderStyle.None;
					break;
				case HighlightAreaAnnotation.BorderStyleValue.Solid:
					hiliteArea.BorderStyle = HiliteArea.Types.HiliteAreaBorderStyle.Solid;
					break;
				case HighlightAreaAnnotation.BorderStyleValue.Dotted:
					hiliteArea.BorderStyle = HiliteArea.Types.HiliteAreaBorderStyle.Dot;
					break;
				case HighlightAreaAnnotation.BorderStyleValue.Dashed:
					hiliteArea.BorderStyle = HiliteArea.Types.HiliteAreaBorderStyle.Dash;
					break;
			}

			hiliteArea.BorderLeftColor = GetColorGPBData(highArea.LeftBorder.Color);
			hiliteArea.BorderLeftThickness = highArea.LeftBorder.Thickness;
			hiliteArea.BorderRightColor = GetColorGPBData(highArea.RightBorder.Color);
			hiliteArea.BorderRightThickness = highArea.RightBorder.Thickness;
			hiliteArea.BorderTopColor = GetColorGPBData(highArea.TopBorder.Color);
			hiliteArea.BorderTopThickness = highArea.TopBorder.Thickness;
			hiliteArea.BorderBottomColor = GetColorGPBData(highArea.BottomBorder.Color);
			hiliteArea.BorderBottomThickness = highArea.BottomBorder.Thickness;

			return hiliteArea;
		}


		private void SetHilites(IOIHandle handle, List<oilinkmessages.Hilite> hilites)
		{
			DebugPrint("SetHilites BEGIN");
			// Checks the handle and the list, then sends every converted highlight in one message
			// and waits for Ok.
			if (handle == null)
			{
				throw new OILinkException("SetHilites called with handle == null");
			}

			if (hilites == null)
			{
				throw new OILinkException("SetHilites called with images == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Sethilites;
			Hilites request = new Hilites();
			request.Handle = handle.handle;
			request.HiliteList.Add(hilites);
			toNative.Hilites = request;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "SetHilites");
			DebugPrint("SetHilites END");
		}

		public int GetIoIdForFile(FileInfo fileinfo)
		{
			// Registers the file as a read-only source and returns the id it took. For example,
			// with the counter at 4 the file is stored under 4, the counter becomes 5, and 4 is
			// returned.
			IBasicIO bio = new FileToBasicIO(fileinfo, false);
			bio.getUnderlyingFile();
			m_fileslist.Add(m_MaxFileID++, bio);
			return (m_MaxFileID - 1);
		}

		public int GetIoIdForFile(Stream strm)
		{
			// Same as the file overload, but the stream is wrapped as a read-only source.
			IBasicIO bio = new StreamToBasicIO(strm, null, false);
			m_fileslist.Add(m_MaxFileID++, bio);
			return m_MaxFileID - 1;
		}

		public void EXApplyHilites(IOIHandle handle, string json)
		{
			// The JSON string is passed to the child unchanged; the reply is a plain Ok.
			DebugPrint("EXApplyHilites BEGIN");
			if (handle == null)
			{
				throw new OILinkException("EXApplyHilites called with handle == null");
			}

			if (json == null)
			{
				throw new OILinkException("EXApplyHilites called with json == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Exapplyhilites;

			EXApplyHilites request = new EXApplyHilites();
			request.Handle = handle.handle;
			request.Json = json;

			toNative.ExApplyHilites = request;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "EXApplyHilites");
			DebugPrint("EXApplyHilites END");
		}

		public void EXRedactText(IOIHandle handle, uint StartACC, uint EndACC, string Label)
		{
			// Sends the StartACC to EndACC range and the label, with no check on the order of the
			// range.
			DebugPrint("EXRedactText BEGIN");
			if (handle == null)
			{
				throw new OILinkException("EXRedactText called with handle == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Exredacttext;

			EXRedactText request = new EXRedactText();
			request.Handle = handle.handle;
			request.StartACC = StartACC;
			request.EndACC = EndACC;
			request.Label = Label;

			toNative.ExRedactText = request;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "EXRedactText");
			DebugPrint("EXRedactText END");
		}

		public long EXCountPages(IOIHandle handle, int FormatId)
		{
			// Sends the format id with the handle and returns the page count from the reply.
			DebugPrint("EXCountPages BEGIN");
			if (handle == null)
			{
				throw new OILinkException("EXCountPages called with handle == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Excountpages;

			EXCountPages request = new EXCountPages();
			request.Handle = handle.handle;
			request.Format = FormatId;

			toNative.ExCountPages = request;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Excountpagesresponse, "EXCountPages");
			DebugPrint("EXCountPages END");

			return response.ExCountPagesResponse.DwPageCount;
		}

		public void SetCallback(IOILinkCallback cb)
		{
			// A null callback falls back to the default callback created in the constructor.
			m_callback = cb == null ? m_defaultcallback : cb;
		}

		public override String ToString()
		{
			// Reads the id from the Process object, not the handshake value stored in
			// m_nativeProcessId.
			return ("OILink " + m_nativeProcess.Id.ToString());
		}

		/// <summary>
		/// Five-byte pipe frame header: one marker byte, 191, then a four-byte length.
		/// readPBMessage and sendPBMessage share it, so the two must not run at once on the same
		/// instance.
		/// </summary>
		OILinkByteBuffer _PBMessageHeader = new OILinkByteBuffer(5);

		// NOTE: readPBMessage and sendPBMessage could use an optimization in that we could allocate a 5 byte value member variables
		//       and re-use them.
		oilinkmessages.ToClient readPBMessage()
		{
			// This checks the public UseSharedMemory, as setup and teardown do.
			if (UseSharedMemory)
			{
				return readSMMessage();
			}

			// Pipe framing: a 300-byte message arrives as the marker byte, four length bytes, then
			// 300 payload bytes. The length is read before the marker is checked, and the byte
			// order is the one OILinkByteBuffer uses.
			_PBMessageHeader.Position = 0;
			if (_PBMessageHeader.FillBuffer(m_nativeCout, 5) != 5)
			{
				throw new OILinkException("OILink Error : Not enough data read.");
			}

			byte magic = _PBMessageHeader.GetByte();

			int byteCount = _PBMessageHeader.GetInt();
			if (magic != 191)
			{
				throw new OILinkException("OILink Error : Unexpected data encountered.");
			}

			OILinkByteBuffer bbuf = new OILinkByteBuffer(byteCount);
			int n = bbuf.FillBuffer(m_nativeCout, byteCount);
			if (n != byteCount)
			{
				throw new OILinkException("Read of message did not return expected number of bytes");
			}

			// The payload is parsed into a fresh ToClient, so nothing from an earlier message
			// carries over.
			oilinkmessages.ToClient message = new oilinkmessages.ToClient();
			try
			{
				message.MergeFrom(bbuf.Buffer);
			}
			catch (Exception)
			{
				throw;
			}

			return message;
		}

		/// <summary>
		/// Our shared memory messages has a 2 byte header describing the content as valid or not.  This measures
		/// Some of the cost of mutex releases/creation and results in a 25x improvement in message trip time
		/// Message bytes represent is a 4 byte length which can be returned by byteBuf.GetInt()
		/// When we receive an 'XX' we are blocked on a mutex wait. This allows us to terminate blocking safely
		/// </summary>

		byte[] _SMMessageHeader = new byte[6];

		// The amount of data to send back to the other process before we hit the semaphore
		private int _DataOffset;

		/// <summary>
		/// The shared buffer layout is: bytes 0 and 1 are a state tag, bytes 2 to 5 hold the length
		/// in machine byte order, the protobuf payload starts at byte 6, and any raw data follows
		/// it. A message is accepted only when the tag is T then C. After parsing, the tag is
		/// changed to X then X and the method returns while still holding the mutex, so ReadBytes
		/// can read the trailing data and the next sendSMMessage writes and then releases it.
		/// </summary>
		oilinkmessages.ToClient readSMMessage()
		{
			if (_MemMapFileStream == null)
			{
				return null;
			}

			bool gotMessage = false;
			while (!gotMessage)
			{
				try
				{
					Thread.Sleep(0);

					// Sleep(0) yields the rest of the time slice before blocking. A child that
					// exits while owning the mutex causes AbandonedMutexException here.
					_SMMutex.WaitOne();
				}
				catch (AbandonedMutexException)
				{
					//If the mutex is abandoned its because OILINK is being shot down
					//So we catch the exception which is thrown up to the execute first chance exception handler
					throw new OILinkTerminatedException();
				}
				catch (ThreadInterruptedException)
				{
					//Now determine if this is told to us to terminate or if the process stopped
					TMIStatus state = TMIStatus.TimedOut;
					TimeSpan elapsedTime = TimeSpan.Zero;
					// A thread interrupt is turned into a timeout exception. The monitor's state
					// decides between a pulse timeout and a process timeout, with zero elapsed
					// time when it reports no status.
					if (OILinkMonitor.GetStatus(ref state, ref elapsedTime))
					{
						if (state == TMIStatus.PulseTimedOut)
						{
							//We exceeded the time limit since we received the last pulse
							throw new OILinkPulseTimeOutException(elapsedTime);
						}
						//We exceeded the amount of time a process can run
						throw new OILinkProcessTimeOutException(elapsedTime);
					}

					//For now we have no elapsedTime..
					throw new OILinkProcessTimeOutException(TimeSpan.Zero);
				}
				catch (Exception)
				{
					throw;
				}
				//grab the control mutex so we can read from the buffer

				// rewind the stream.
				_MemMapFileStream.Seek(0, SeekOrigin.Begin);

				//Read the message..
				_MemMapFileStream.Read(_SMMessageHeader, 0, 6);

				//Check if we have a valid 'local' message 
				if (_SMMessageHeader[0] == (byte)'T'
					&& _SMMessageHeader[1] == (byte)'C')
				{
					//Get the string represented
					int byteCount = BitConverter.ToInt32(_SMMessageHeader, 2);

					//Do some checks
					if (byteCount > MMFILESIZE)
					{
						//Fatal!
						throw new OILinkException("Read size exceeded buffer size");
					}

					// The payload is copied from the stream's current position, which is byte 6,
					// right after the header read above.
					OILinkByteBuffer bbuf = new OILinkByteBuffer(byteCount);
					bbuf.CopyToBuffer(_MemMapFileStream, byteCount);

					// Example: a 120-byte payload puts the following raw data at offset 126, where
					// ReadBytes starts.
					_DataOffset = 6 + byteCount;

					//Now attempt to build the message from the buffer..
					oilinkmessages.ToClient message = new oilinkmessages.ToClient();

					try
					{
						message.MergeFrom(bbuf.Buffer);
					}
					catch (Exception)
					{
						throw;
					}

					//Rewind the shared memory to the beginning and write an 'XX' to signal its read
					_MemMapFileStream.Seek(0, SeekOrigin.Begin);
					// Marking the buffer X then X keeps this message from being parsed a second
					// time.
					_MemMapFileStream.WriteByte((byte)'X');
					_MemMapFileStream.WriteByte((byte)'X');

					return message;
				}

				// Without a valid message, the mutex is released so the child can write, and the
				// child's liveness is checked. If the child is gone or has exited, null is
				// returned. If it is still running, the loop waits again, so this is a polling
				// loop paced only by Sleep(0).
				_SMMutex.ReleaseMutex();

				//We have to wait for another 'response', If the process is dead return null
				if (m_nativeProcess == null)
				{
					return null;
				}

				int exitCode = -1;
				try
				{
					exitCode = m_nativeProcess.ExitCode;
					//OI doesn't through exceptions its messages..
					return null;
				}
				catch (InvalidOperationException)
				{
					//This only occurs when the process is still running..
					continue;
				}
				catch (Exception)
				{
					//We're dead
					return null;
				}
			}
			return null;
		}

		void sendPBMessage(oilinkmessages.ToNative mes, IOILinkByteBuffer buf = null)
		{
			if (UseSharedMemory)
			{
				sendSMMessage(mes, buf);
				return;
			}

			// Pipe mode: the frame header, then the protobuf bytes, then any raw buffer bytes, all
			// on the same pipe.
			int count = mes.CalculateSize();
			_PBMessageHeader.Position = 0;
			_PBMessageHeader.PutByte(191);
			_PBMessageHeader.PutInt(count);
			_PBMessageHeader.WriteBuffer(m_nativeCin);

			mes.WriteTo(m_nativeCin.BaseStream);
			m_nativeCin.Flush();

			if (buf != null)
			{
				sendBytes(buf);
			}
		}

		/// <summary>
		/// Writes a message, and any following bytes, to the shared memory buffer and releases it to the native process.
		/// </summary>
		/// <param name="mes"></param>
		void sendSMMessage(oilinkmessages.ToNative mes, IOILinkByteBuffer buf)
		{
			// The length goes to offset 2 and the payload right after it at offset 6, followed by
			// any raw buffer. The T then S tag is written to offset 0 last, and then the mutex is
			// released, which hands the buffer to the child. The release requires the thread that
			// owns the mutex, either from creation or from the last readSMMessage.
			if (_MemMapFileStream == null)
			{
				throw new InvalidOperationException("Cannot write to shared memory buffer after handle is closed");
			}

			_MemMapFileStream.Seek(2, SeekOrigin.Begin);

			int count = mes.CalculateSize();

			_MemMapFileStream.Write(BitConverter.GetBytes(count), 0, 4);

			//Just error out..
			if (count > MMFILESIZE)
			{
				throw new OILinkException("Write size exceeded buffer size");
			}

			// The payload is written at the stream's current position, which is offset 6 after the
			// four length bytes.
			mes.WriteTo(_MemMapFileStream);

			if (buf != null)
			{
				buf.WriteRemainingBytes(_MemMapFileStream);
			}

			// write out the on message terminator bytes
			_MemMapFileStream.Seek(0, SeekOrigin.Begin);
			_MemMapFileStream.WriteByte((byte)'T');
			_MemMapFileStream.WriteByte((byte)'S');

			try
			{
				_SMMutex.ReleaseMutex();
			}
			catch (Exception)
			{
				throw;
			}
		}

		void sendBytes(IOILinkByteBuffer bytes)
		{
			// Pipe mode only; the bytes follow the message just written on the same pipe.
			bytes.WriteRemainingBytes(m_nativeCin);
			m_nativeCin.Flush();
		}

		IOILinkByteBuffer ReadBytes(int count)
		{
			// In shared-memory mode the data is taken from _DataOffset, which was set by the most
			// recent readSMMessage. It must therefore be called for the message just read, before
			// any other read. In pipe mode the next count bytes are taken from the pipe.
			OILinkByteBuffer bbuf = new OILinkByteBuffer(count);

			if (UseSharedMemory)
			{
				//This is all small potatoes in regards to whats been 'shared' so read from the shared memory, but don't release the mutex
				//This is performant, but the native side needs to be sure not to DEADLOCK in an uncaught exception scenario..
				//I think its ok because we use the PULSE timeout to detect unexpected process death
				bbuf.FillBuffer(_MemMapFileStream, _DataOffset, count);
			}
			else
			{
				bbuf.FillBuffer(m_nativeCout, count);
			}

			return bbuf;
		}

		private void respondToRead(oilinkmessages.IOReadBytes ioRead)
		{
			// Reads from the registered source, repeating until the requested count is reached or
			// a read returns 0, each time at Position plus the bytes already read. Any exception
			// is turned into a reply carrying 0 bytes, so the child sees an empty read rather than
			// an error. The bytes go back to the child right after the Iodata message.
			if (m_printDebugIo)
			{
				System.Console.WriteLine("Received Read message position:" + ioRead.Position + " count:" + ioRead.Count);
			}
			int ioId = ioRead.IoId;
			if (m_fileslist.ContainsKey(ioId) == false)
			{
				throw new IOException("ioId of " + ioId + " is out of range");
			}

			IBasicIO sink = m_fileslist[ioId];
			OILinkByteBuffer bbuf = new OILinkByteBuffer(ioRead.Count);

			int numretrys = 0;
			int bytesToRead = ioRead.Count;
			int totalBytesRead = 0;
			int bytesRead = 0;

			try
			{
				Boolean LastRead = false;
				while (!LastRead)
				{
					numretrys++;
					//This method reads aligning the 'shared memory data' past the header
					bytesRead = sink.readAt(ioRead.Position + totalBytesRead, bbuf);

					totalBytesRead += bytesRead;
					bytesToRead -= bytesRead;

					if (bytesRead == 0 || bytesToRead == 0)
					{
						LastRead = true;
					}
				}
				if (_oiLinkMetricsData != null)
				{
					// Counts a partial read. For a 1000-byte request: 600 then 400 takes two reads
					// with a non-zero last read, so it counts. A single read of 1000 does not
					// count. 600 then 0 ends at end of file and does not count.
					if ((numretrys == 2 && bytesRead != 0) || numretrys > 2)
					{
						_oiLinkMetricsData.NumPartialReads++;
					}
				}
			}
			catch (Exception)
			{
				totalBytesRead = 0;
			}
			bbuf.Position = 0;
			bbuf.Limit = totalBytesRead;

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Iodata;
			oilinkmessages.IOData request = new oilinkmessages.IOData();
			request.Count = totalBytesRead;
			if (_oiLinkMetricsData!=null)
			{
				_oiLinkMetricsData.InputBytesRead += totalBytesRead;
			}
			request.IoId = ioRead.IoId;
			toNative.IoData = request;
			sendPBMessage(toNative, bbuf);
		}

		private void respondToGetFileSize(oilinkmessages.JustIoId justIoId)
		{
			// Replies with the registered source's size; an unknown id throws IOException before
			// any reply is sent.
			int ioId = justIoId.IoId;
			if (m_fileslist.ContainsKey(ioId) == false)
			{
				throw new IOException("ioId of " + ioId + " is out of range");
			}

			IBasicIO sink = m_fileslist[ioId];

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Iogetfilesizeresponse;
			oilinkmessages.IOGetFileSizeResponse request = new oilinkmessages.IOGetFileSizeResponse();
			request.Size = sink.getSize();

			toNative.IoGetFileSizeResponse = request;
			sendPBMessage(toNative);
		}

		private void respondToGetMemMapInfo(oilinkmessages.JustIoId justIoId)
		{
			// Needs the exact type MemoryMappedFileToBasicIO, so a subclass is rejected. A size of
			// 0 is sent with ContainsSize false, and ContainsMapFileName is false when the name is
			// null.
			int ioId = justIoId.IoId;
			if (m_fileslist.ContainsKey(ioId) == false)
			{
				throw new IOException("ioId of " + ioId + " is out of range");
			}

			IBasicIO sink = m_fileslist[ioId];

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Iogetmemmapfileresponse;
			oilinkmessages.IOGetMemMapFileResponse request = new oilinkmessages.IOGetMemMapFileResponse();

			if (sink.GetType() == typeof(MemMapFileToBasicIO))
			{
				//Always set the size, even if zero
				request.Size = sink.getSize();

				//If we have one..
				request.ContainsSize = request.Size != 0;

				//And the name if its populated
				request.MapFileName = ((MemMapFileToBasicIO)sink).getMemoryMapFileName();

				//Set this flag
				request.ContainsMapFileName = request.MapFileName != null;
			}
			else
			{
				throw new Exception("Expected a Memory mapped file in respondToGetMemMapInfo - but did not get one");
			}

			toNative.IoGetMemMapFileResponse = request;
			sendPBMessage(toNative);
		}

		private void respondToGetFileInfo(oilinkmessages.JustIoId justIoId)
		{
			// Sends the full path and the file name when the source has an underlying file;
			// otherwise both flags are false and nothing else is filled in.
			int ioId = justIoId.IoId;
			if (m_fileslist.ContainsKey(ioId) == false)
			{
				throw new IOException("ioId of " + ioId + " is out of range");
			}

			IBasicIO sink = m_fileslist[ioId];

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Iogetfileinforesponse;
			oilinkmessages.IOGetFileInfoResponse request = new oilinkmessages.IOGetFileInfoResponse();

			FileInfo fileInfo = sink.getUnderlyingFile();
			if (fileInfo != null)
			{
				request.ContainsPath = true;
				request.Path = fileInfo.FullName;

				request.ContainsName = true;
				request.Name = fileInfo.Name;
			}
			else
			{
				request.ContainsPath = false;
				request.ContainsName = false;
			}

			toNative.IoGetFileInfoResponse = request;
			sendPBMessage(toNative);
		}

		private void respondToCreateNewFile(oilinkmessages.CreateNewFileCallback createNewFileCallback)
		{
			// Asks the callback for a sink; an empty Path is passed as null. On IOException, or
			// when the callback returns null, the child is told to use its defaults. Other
			// exceptions leave waitForMessage without any reply being sent. A returned sink is
			// registered under a new id, which is sent together with its URL.
			DebugPrint(createNewFileCallback.ToString());

			//Wrap in a try/catch and log if there's a problem
			NewFileAssociation association;
			ICreateNewFileResponse fileCreateResponse;

			try
			{ 
			association = MapAssociation(createNewFileCallback.Association);
			fileCreateResponse = m_callback.createNewFile(createNewFileCallback.ParentOutputId,
				createNewFileCallback.OutputId, association,
				createNewFileCallback.Path.Length > 0 ? createNewFileCallback.Path : null);
			}
			catch(IOException ioe)
			{
				DebugPrint(ioe.StackTrace);
				fileCreateResponse = null;
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Createnewfileresponse;
			oilinkmessages.CreateNewFileResponse response = new oilinkmessages.CreateNewFileResponse();
			if (fileCreateResponse != null)
			{
				int bufferId = m_MaxFileID++;
				m_fileslist.Add(bufferId, fileCreateResponse.getSink());

				response.UseDefaults = false;
				response.IoId = bufferId;
				response.Url = fileCreateResponse.getUrl();
			}
			else
			{
				response.UseDefaults = true;
			}
			toNative.CreateNewFileResponse = response;
			sendPBMessage(toNative);
		}

		private void respondToOpenFile(oilinkmessages.OpenFileCallback openFileCallback)
		{
			// Any exception from the callback is logged, and the child is then told the open was
			// not handled. The protobuf file type is cast directly to OpenFileType, so the two
			// enums must keep the same numbers.
			IOpenFileResponse fileOpenResponse;
			try
			{
				fileOpenResponse = m_callback.OpenFile(
				(OpenFileType)openFileCallback.FileType,
				openFileCallback.FileName);
			}
			catch (Exception e)
			{
				fileOpenResponse = null;
				DebugPrint(e, string.Format("Error Opening secondary file (Type = {0})", openFileCallback.FileType));
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Openfileresponse;
			oilinkmessages.OpenFileResponse response = new oilinkmessages.OpenFileResponse();

			if (fileOpenResponse != null)
			{
				int bufferId = m_MaxFileID++;
				m_fileslist.Add(bufferId, fileOpenResponse.getSink());
				DebugPrint("OPENFILECALLBACK returning ioId " + bufferId.ToString());
				response.WasHandled = true;
				response.IoId = bufferId;
			}
			else
			{
				response.WasHandled = false;
			}
			toNative.OpenFileResponse = response;
			sendPBMessage(toNative);
		}

		void handleNewFileInfo(oilinkmessages.NewFileInfoCallback newFileInfoCallback)
		{
			// Empty Path and Url are passed to the callback as null. If the callback throws
			// IOException, the notifier is not fired and no acknowledgment is sent; any other
			// exception leaves waitForMessage.
			DebugPrint(newFileInfoCallback.ToString());

			//Wrap in a try/catch and log if there's a problem
			try
			{
				NewFileAssociation association = MapAssociation(newFileInfoCallback.Association);
				m_callback.newFileInfo(newFileInfoCallback.ParentOutputId, newFileInfoCallback.OutputId, association,
					newFileInfoCallback.Path.Length > 0 ? newFileInfoCallback.Path : null,
					newFileInfoCallback.Url.Length > 0 ? newFileInfoCallback.Url : null);

				// Notify once that the root file has been created.
				// This block must fail as a whole if the call to callback.newFileInfo fails.
				if ((newFileInfoCallback.Association == oilinkmessages.Association.Root) && (_rootFileCreationNotifier != null))
				{
					_rootFileCreationNotifier();
					_rootFileCreationNotifier = null;
				}

				SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgenewfileinfo);
			}
			catch (IOException ioe)
			{
				DebugPrint(ioe.StackTrace);
			}
		}

		private void respondToNewPage(oilinkmessages.NewPageCallback newPageCallback)
		{
			// A null margin text from the callback is sent as an empty MarginText, so the child
			// always gets a reply unless an IOException occurs, in which case nothing is sent.
			DebugPrint(newPageCallback.ToString());

			//Wrap in a try/catch and log if there's a problem
			try
			{
				OutsideIn.Options.MarginText text = m_callback.NewPage(newPageCallback.DwPageNumber);

				oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
				toNative.Type = oilinkmessages.ToNative.Types.Type.Newpagecallbackresponse;

				if (text != null)
				{
					toNative.NewPageCallbackResponse = GetMarginTextPBData(text);
				}
				else
				{
					toNative.NewPageCallbackResponse = new oilinkmessages.MarginText();
				}

				sendPBMessage(toNative);
			}
			catch (IOException ioe)
			{
				DebugPrint(ioe.StackTrace);
			}
		}

		private void respondToPageInfo(PageInfoCallback pageInfoCallback)
		{
			// Slide notes are split on both CR and LF, so "a\r\nb" gives "a", "", "b". The
			// visibility callback runs only for hidden pages and then receives false. The
			// acknowledgment is sent in every case.
			DebugPrint(pageInfoCallback.ToString());

			// Send Data to Client (If given by Export via Callback Methods)
			if (pageInfoCallback.Slidenotes.Length > 0)
			{
				Char[] split = { '\r', '\n' };
				m_callback.PageInfoSlideNotes(pageInfoCallback.DwPageNumber, pageInfoCallback.Slidenotes.Split(split));
			}

			if (pageInfoCallback.BHidden)
			{
				m_callback.PageInfoVisibility(pageInfoCallback.DwPageNumber, !pageInfoCallback.BHidden);
			}

			//Acknowledge Receipt of PageInfo Data
			SendAcknowledgementMessage((int)oilinkmessages.ToNative.Types.Type.Acknowledgepageinfo);
		}

		private void respondToCreateTempFile()
		{
			// IOException and a null result are both reported to the child as not handled. A
			// returned sink is registered under a new id, which is sent back with the reply.
			ICreateTempFileResponse createFileResponse;
			try
			{
				createFileResponse = m_callback.createTempFile();
			}
			catch (IOException ioe)
			{
				DebugPrint(ioe.StackTrace);
				createFileResponse = null;
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Createnewtempfileresponse;
			oilinkmessages.CreateNewTempFileResponse response = new oilinkmessages.CreateNewTempFileResponse();

			if (createFileResponse != null)
			{
				int bufferId = m_MaxFileID++;
				m_fileslist.Add(bufferId, createFileResponse.getSink());

				response.IoId = bufferId;
				response.WasHandled = true;
			}
			else
			{
				response.WasHandled = false;
			}

			toNative.CreateNewTempFileResponse = response;
			sendPBMessage(toNative);
		}

		/// <summary>
		/// Maps a protobuf association enum to an OILink.API.NewFileAssociation enum
		/// </summary>
		/// <param name="oilinkassociation">Protobuf association to transform</param>
		/// <returns></returns>
		private global::OILink.API.NewFileAssociation MapAssociation(oilinkmessages.Association oilinkassociation)
		{
			// An association value with no case here maps to InvalidA, the same as Invalida.
			global::OILink.API.NewFileAssociation retVal = global::OILink.API.NewFileAssociation.InvalidA;
			switch (oilinkassociation)
			{
				case oilinkmessages.Association.Invalida:
					retVal = global::OILink.API.NewFileAssociation.InvalidA;
					break;

				case oilinkmessages.Association.Root:
					retVal = global::OILink.API.NewFileAssociation.Root;
					break;

				case oilinkmessages.Association.Sibling:
					retVal = global::OILink.API.NewFileAssociation.Sibling;
					break;

				case oilinkmessages.Association.Child:
					retVal = global::OILink.API.NewFileAssociation.Child;
					break;

				case oilinkmessages.Association.Copy:
					retVal = global::OILink.API.NewFileAssociation.Copy;
					break;

				case oilinkmessages.Association.Requiredname:
					retVal = global::OILink.API.NewFileAssociation.RequiredName;
					break;
			}
			return retVal;
		}

		#region IOILink Sync/Async API method

		/// <summary>
		/// Cumulative option sets are not supported here: this property is false and
		/// SetCumulativeOptions always throws.
		/// </summary>
		public bool CanHandleCumulativeSet { get { return (false); } }

		public void SetCumulativeOptions(string jsonOptions)
		{
			throw new System.NotSupportedException("Local OILink does not support setting cumulative options");
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, IBasicIO basicIO)
		{
			// Registers the option's file or stream under a new id so the child can read it during
			// the wait. When optionId is 3, the directory of the underlying file becomes the
			// template directory returned by getTemplateDirectory.
			DebugPrint("DASetOption BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}
			if (basicIO == null)
			{
				throw new OILinkException("DASetOption called with basicIO == null");
			}
			if (optionId == 3)
			{
				FileInfo fileInfo = basicIO.getUnderlyingFile();
				if (fileInfo != null)
				{
					m_templateDirectory = fileInfo.Directory;
				}
			}
			int bufferId = m_MaxFileID++;
			m_fileslist.Add(bufferId, basicIO);

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;
			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.File;
			request.IoId = bufferId;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
			DebugPrint("DASetOption END");
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, String strValue)
		{
			// A null hdoc sends handle 0, and a null string leaves StringData at its default.
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - string BEGIN");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;
			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.String;
			if (strValue != null)
			{
				request.StringData = strValue;
			}
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - string END");
			}
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, Boolean bData)
		{
			// The scalar overloads differ only in the OptionType and the single data field they
			// set. Each sends handle 0 when hdoc is null and waits for Ok.
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - bool BEGIN");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;
			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Bool;
			request.BoolData = bData;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - bool END");
			}
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, short wData)
		{
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - word BEGIN");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;
			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Word;
			request.WordData = wData;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - word END");
			}
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, float fData)
		{
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - float BEGIN");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;
			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Float;
			request.FloatData = fData;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - float END");
			}
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, Int32 longData)
		{
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - dword BEGIN");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;
			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Dword;
			request.DwordData = longData;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
			if (m_printDebug)
			{
				System.Console.WriteLine("DASetOption - dword END");
			}
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, ITiffOptions tiffOptions)
		{
			// MultiPage is sent as DwTIFFFlags 1 and single page as 0; the other four values are
			// copied as they are.
			DebugPrint("DASetOption BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (tiffOptions == null)
			{
				throw new OILinkException("DASetOption called with data == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Tiffoptions;
			request.TiffOptions = new oilinkmessages.DASetOption.Types.TiffOptions();
			request.TiffOptions.DwColorSpace = tiffOptions.ColorSpace;
			request.TiffOptions.DwCompression = tiffOptions.Compression;
			request.TiffOptions.DwFillOrder = tiffOptions.FillOrder;
			request.TiffOptions.DwByteOrder = tiffOptions.ByteOrder;
			request.TiffOptions.DwTIFFFlags = tiffOptions.MultiPage ? 1 : 0;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");

		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, OutsideIn.Options.PageInfo data)
		{
			// The unit enum is sent as its integer value, together with the height and width.
			DebugPrint("DASetOption BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (data == null)
			{
				throw new OILinkException("DASetOption called with data == null");
			}


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Defaultpagesize;
			request.DefaultPageSize = new oilinkmessages.DASetOption.Types.DefaultPageSize();
			request.DefaultPageSize.WUnits = (int)data.Units;
			request.DefaultPageSize.FHeight = data.Height;
			request.DefaultPageSize.FWidth = data.Width;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");

		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, IMargins margins)
		{
			// The four margin values are copied into one message without any unit conversion.
			DebugPrint("DASetOption BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (margins == null)
			{
				throw new OILinkException("DASetOption called with margins == null");
			}


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Defaultprintmargins;
			request.DefaultPrintMargins = new oilinkmessages.DASetOption.Types.DefaultPrintMargins();
			request.DefaultPrintMargins.DwBottom = margins.Bottom;
			request.DefaultPrintMargins.DwLeft = margins.Left;
			request.DefaultPrintMargins.DwRight = margins.Right;
			request.DefaultPrintMargins.DwTop = margins.Top;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");

		}

		public void DASetOption(IOIHandle hdoc, MailHeaders mailhdrs)
		{
			// Sends one option message per entry, each as a full round trip: 337892 for the
			// baseline, 337893 for each visible header and 337894 for each hidden one. Standard
			// headers carry empty names and labels. Custom headers share the running idx across
			// the visible and hidden lists, so two visible custom headers and one hidden one get
			// ids 0, 1 and 2.
			DASetOption(hdoc, 337892, (int)mailhdrs.Baseline);
			if (mailhdrs.VisibleStandardHeadersList != null)
			{
				foreach (MailHeaders.MailTypeValue type in mailhdrs.VisibleStandardHeadersList.Keys)
				{
					foreach (MailHeaders.MailHeaderValue header in mailhdrs.VisibleStandardHeadersList[type])
					{
						oilinkmessages.DASetOption.Types.MailHeaderInfo hdrInfo = new oilinkmessages.DASetOption.Types.MailHeaderInfo();
						hdrInfo.DwHeaderID = (int)header;
						hdrInfo.DwSubtypeID = (int)type;
						hdrInfo.WsMimeHeaderLabel = "";
						hdrInfo.WsMimeHeaderName = "";
						DASetOption(hdoc, 337893, hdrInfo);
					}
				}
			}
			if (mailhdrs.HiddenStandardHeadersList != null)
			{
				foreach (MailHeaders.MailTypeValue type in mailhdrs.HiddenStandardHeadersList.Keys)
				{
					foreach (MailHeaders.MailHeaderValue header in mailhdrs.HiddenStandardHeadersList[type])
					{
						oilinkmessages.DASetOption.Types.MailHeaderInfo hdrInfo = new oilinkmessages.DASetOption.Types.MailHeaderInfo();
						hdrInfo.DwHeaderID = (int)header;
						hdrInfo.DwSubtypeID = (int)type;
						hdrInfo.WsMimeHeaderLabel = "";
						hdrInfo.WsMimeHeaderName = "";
						DASetOption(hdoc, 337894, hdrInfo);
					}
				}
			}
			{
				long idx = 0;
				if (mailhdrs.VisibleCustomHeadersList != null)
				{
					foreach (MailHeaders.MailTypeValue type in mailhdrs.VisibleCustomHeadersList.Keys)
					{
						Dictionary<string, string> headers = mailhdrs.VisibleCustomHeadersList[type];
						foreach (String hdrKey in headers.Keys)
						{
							oilinkmessages.DASetOption.Types.MailHeaderInfo hdrInfo = new oilinkmessages.DASetOption.Types.MailHeaderInfo();
							hdrInfo.DwHeaderID = (long)idx++;
							hdrInfo.DwSubtypeID = (int)type;
							hdrInfo.WsMimeHeaderName = hdrKey;
							hdrInfo.WsMimeHeaderLabel = headers[hdrKey];
							DASetOption(hdoc, 337893, hdrInfo);
						}
					}
				}
				if (mailhdrs.HiddenCustomHeadersList != null)
				{
					foreach (MailHeaders.MailTypeValue type in mailhdrs.HiddenCustomHeadersList.Keys)
					{
						foreach (String hdrKey in mailhdrs.HiddenCustomHeadersList[type])
						{
							oilinkmessages.DASetOption.Types.MailHeaderInfo hdrInfo = new oilinkmessages.DASetOption.Types.MailHeaderInfo();
							hdrInfo.DwHeaderID = (long)idx++;
							hdrInfo.DwSubtypeID = (int)type;
							hdrInfo.WsMimeHeaderName = hdrKey;
							hdrInfo.WsMimeHeaderLabel = "";
							DASetOption(hdoc, 337894, hdrInfo);
						}
					}
				}
			}
		}

		private void DASetOption(IOIHandle hdoc, Int32 optionId, oilinkmessages.DASetOption.Types.MailHeaderInfo data)
		{
			// Sends one prepared header record unchanged and waits for Ok.
			DebugPrint("DASetOption BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (data == null)
			{
				throw new OILinkException("DASetOption called with data == null");
			}


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Mailheaderinfo;
			request.MailHeaderInfo = data;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");

		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, IFontInfo data)
		{
			// Sends the short face name, the attributes as an integer and the height; WType is
			// always 0.
			DebugPrint("DASetOption BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (data == null)
			{
				throw new OILinkException("DASetOption called with font data == null");
			}


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Defaultprintfont;
			request.DefaultPrintFont = new oilinkmessages.DASetOption.Types.DefaultPrintFont();
			request.DefaultPrintFont.SzFace = data.ShortFontFace;
			request.DefaultPrintFont.WAttr = (int)data.FontAttrs;
			request.DefaultPrintFont.WHeight = data.Height;
			request.DefaultPrintFont.WType = 0;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");

		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, IFontAliases fontaliases)
		{
			// IncludeDefaults is sent as false, and a null alias list sends no pairs.
			DebugPrint("DASetOption BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (fontaliases == null)
			{
				throw new OILinkException("DASetOption called with fontaliases == null");
			}


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Printfontalias;
			request.PrintFontAlias = new oilinkmessages.DASetOption.Types.PrintFontAlias();
			request.PrintFontAlias.IncludeDefaults = false;
			if (fontaliases.AliasList != null)
			{
				foreach (string fontName in fontaliases.AliasList.Keys)
				{
					oilinkmessages.DASetOption.Types.FontAlias fontAlias = new oilinkmessages.DASetOption.Types.FontAlias();
					fontAlias.Original = fontName;
					fontAlias.Alias = fontaliases.AliasList[fontName];
					request.PrintFontAlias.FontAliasPairs.Add(fontAlias);
				}
			}
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");

		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, IFontList fontlist)
		{
			// BExclude tells whether the names form an exclude list; a null list sends no names.
			DebugPrint("DASetOption BEGIN");

			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (fontlist == null)
			{
				throw new OILinkException("DASetOption called with fontlist == null");
			}


			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Fontfilter;
			request.FontFilter = new oilinkmessages.DASetOption.Types.FontFilter();
			request.FontFilter.BExclude = fontlist.IsExcludeList;
			if (fontlist.FontsList != null)
			{
				foreach (string fontName in fontlist.FontsList)
				{
					request.FontFilter.FontNameList.Add(fontName);
				}
			}
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
		}

		private void DASetOption(IOIHandle hdoc, Int32 optionId, oilinkmessages.DASetOption.Types.StringList data)
		{
			// Unlike the other overloads, it accepts a null hdoc and then sends handle 0.
			DebugPrint("DASetOption BEGIN");

			if (data == null)
			{
				throw new OILinkException("DASetOption called with data == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Stringlist;
			request.StringList = data;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, List<String> stringslist)
		{
			// A null list sends one empty string list. Otherwise strings are grouped into messages
			// of about 25000 characters. When adding a string would pass that limit and the
			// current group is not empty, the group is sent first, and every later group uses
			// optionId | 32768. Example: lengths 15000, 15000 and 5000 send [15000] under
			// optionId, then [15000, 5000] under optionId | 32768. A single longer string is still
			// sent as its own group.
			if (stringslist == null)
			{
				oilinkmessages.DASetOption.Types.StringList stringlist = new oilinkmessages.DASetOption.Types.StringList();
				DASetOption(hdoc, optionId, stringlist);
				return;
			}

			int currentId = optionId;
			int currentSize = 0;
			// Purduce protocol buffer string lists with at most 25 KB of strings
			oilinkmessages.DASetOption.Types.StringList stringlist1 = new oilinkmessages.DASetOption.Types.StringList();

			foreach (String s in stringslist)
			{
				if ((s.Length + currentSize) > 25000 && currentSize != 0)
				{
					DASetOption(hdoc, currentId, stringlist1);
					currentId = optionId | 32768;
					currentSize = 0;
					stringlist1 = new oilinkmessages.DASetOption.Types.StringList();
				}


				stringlist1.Strings.Add(s);
				currentSize = currentSize + s.Length;
			}

			DASetOption(hdoc, currentId, stringlist1);
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, OutsideIn.Options.MarginText margindata)
		{
			// Converts the margin text through GetMarginTextPBData, the same conversion used for
			// new-page replies.
			DebugPrint("DASetOption - Margin Text BEGIN");
			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}
			if (margindata == null)
			{
				throw new OILinkException("DASetOption called with data == margindata");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;
			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Margintext;
			request.MarginText = GetMarginTextPBData(margindata);
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");

		}

		private oilinkmessages.MarginText GetMarginTextPBData(OutsideIn.Options.MarginText data)
		{
			// Splits each location value into bit fields: the low four bits become Linenum and the
			// bits from bit 8 upward become Location, so bits 4 to 7 are dropped. Example: 0x0302
			// gives Linenum 2 and Location 3.
			oilinkmessages.MarginText marginText = new oilinkmessages.MarginText();

			List<oilinkmessages.MarginTextItem> MarginTextItems = new List<oilinkmessages.MarginTextItem>();

			foreach (OutsideIn.Options.MarginText.Location loc in data.TextList.Keys)
			{
				int position = ((int)loc);

				oilinkmessages.MarginTextItem item = new oilinkmessages.MarginTextItem();
				item.Linenum = position & 0x0F;
				item.Location = (position >> 8);
				item.Text = data.TextList[loc];
				MarginTextItems.Add(item);
			}

			marginText.Margintexts.Add(MarginTextItems);

			return marginText;
		}

		public void DASetOption(IOIHandle hdoc, Int32 optionId, ShortDateFormat data)
		{
			// Sends the order as a short, the three digit counts as ints and the separator
			// character.
			DebugPrint("DASetOption -Date Order BEGIN");

			if (hdoc == null)
			{
				throw new OILinkException("DASetOption called with hdoc == null");
			}

			if (data == null)
			{
				throw new OILinkException("DASetOption called with data == null");
			}

			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Dasetoption;

			oilinkmessages.DASetOption request = new oilinkmessages.DASetOption();
			request.Handle = hdoc == null ? 0 : hdoc.handle;
			request.Id = optionId;
			request.Type = oilinkmessages.DASetOption.Types.OptionType.Dateorder;
			request.DateOrderOption = new oilinkmessages.DASetOption.Types.DateOrderOptions();
			request.DateOrderOption.SOrder = (short)data.Order;
			request.DateOrderOption.SDayDigits = (int)data.NumberDayDigits;
			request.DateOrderOption.SMonthDigits = (int)data.NumberMonthDigits;
			request.DateOrderOption.SYearDigits = (int)data.NumberYearDigits;
			request.DateOrderOption.CDateSep = data.DateSeparator;
			toNative.DaSetOption = request;
			sendPBMessage(toNative);


			oilinkmessages.ToClient response = waitForMessage(oilinkmessages.ToClient.Types.Type.Ok, "DASetOption");
		}

		public String UTGetTogglesList()
		{
			// Reads exactly one message directly instead of going through waitForMessage, so any
			// log, pulse or metrics message arriving first makes it throw.
			if (m_printDebug)
			{
				System.Console.WriteLine("UTGetTogglesList BEGIN");
			}
			oilinkmessages.ToNative toNative = new oilinkmessages.ToNative();
			toNative.Type = oilinkmessages.ToNative.Types.Type.Gettoggleslist;
			sendPBMessage(toNative);

			oilinkmessages.ToClient response = readPBMessage();
			if (response == null || response.Type != oilinkmessages.ToClient.Types.Type.Gettoggleslistresponse)
			{
				throw new OILinkException("Get Toggles List message did not produce Gettoggleslistresponse from native process, instead received "
							  + response);
			}
			if (m_printDebug)
			{
				System.Console.WriteLine("UTGetTogglesList END");
			}
			return (response.TogglesListInfo.Toggleslist);
		}

		#endregion
	}
}
