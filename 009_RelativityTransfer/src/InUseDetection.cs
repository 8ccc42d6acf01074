namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Helps detecting if files are in use.
    /// </summary>
    internal static class InUseDetection
    {
        /// <summary>
        /// Passed to RmGetList as the starting reboot-reason value.
        /// </summary>
        private const int RmRebootReasonNone = 0;

        /// <summary>
        /// Max lengths in characters, without the terminator. The marshalled buffers add 1 to each.
        /// </summary>
        private const int CCH_RM_MAX_APP_NAME = 255;

        private const int CCH_RM_MAX_SVC_NAME = 63;

        /// <summary>
        /// Type of the app.
        /// </summary>
        private enum RM_APP_TYPE
        {
            RmUnknownApp = 0,

            RmMainWindow = 1,

            RmOtherWindow = 2,

            RmService = 3,

            RmExplorer = 4,

            RmConsole = 5,

            RmCritical = 1000
        }

        /// <summary>
        /// Starts a new Restart Manager Session.
        /// </summary>
        /// <param name="pSessionHandle">The session handle.</param>
        /// <param name="dwSessionFlags">The session flags.</param>
        /// <param name="strSessionKey">The session key.</param>
        /// <returns>The session identifier.</returns>
        [DllImport("rstrtmgr.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        private static extern int RmStartSession(out uint pSessionHandle, int dwSessionFlags, string strSessionKey);

        /// <summary>
        /// Ends the Restart Manager Session.
        /// </summary>
        /// <param name="pSessionHandle">The session handle..</param>
        /// <returns>
        /// If the function succeeds, the return value is ERROR_SUCCESS.
        /// If the function fails, the return value is a system error code.
        /// </returns>
        [DllImport("rstrtmgr.dll")]
        private static extern int RmEndSession(uint pSessionHandle);

        /// <summary>
        /// Registers resources to be managed with the Restart Manager session.
        /// Once you register resources for a Restart Manager session, you can call
        /// the <see cref="RmGetList"/> function to get an array of all the applications and
        /// services that are using those resources.
        /// </summary>
        /// <param name="pSessionHandle">The session handle.</param>
        /// <param name="nFiles">
        /// The number of files being registered in the array rgsFileNames.
        /// This parameter can be zero if no files are being registered.
        /// </param>
        /// <param name="rgsFilenames">
        /// An array of null-terminated strings that contain full paths of files to be registered
        /// with the Restart Manager session. This parameter can be NULL
        /// if nFiles is 0. Otherwise, the array must contain at least nFiles pointers.
        /// </param>
        /// <param name="nApplications">
        /// The number of RM_UNIQUE_PROCESS structures that are passed with the rgApplications parameter.
        /// This parameter may be zero if no applications are identified.
        /// </param>
        /// <param name="rgApplications">
        /// An array of RM_UNIQUE_PROCESS structures of processes to register with the Restart Manager session.
        /// This parameter may be NULL if no processes are being registered.
        /// </param>
        /// <param name="nServices">The number of services names passed in the rgsServiceNames array.</param>
        /// <param name="rgsServiceNames">
        /// An array of null-terminated strings that contain NT service short names.
        /// This parameter can be NULL if nServices is 0.
        /// </param>
        /// <returns>
        /// If the function succeeds, the return value is ERROR_SUCCESS.
        /// If the function fails, the return value is a system error code.
        /// </returns>
        [DllImport("rstrtmgr.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        private static extern int RmRegisterResources(uint pSessionHandle, uint nFiles, string[] rgsFilenames, uint nApplications, [In] RM_UNIQUE_PROCESS[] rgApplications, uint nServices, string[] rgsServiceNames);

        /// <summary>
        /// Gets an array that contains all the applications and services that are using the resources
        /// that you register by using the <see cref="RmRegisterResources"/> function.
        /// </summary>
        /// <param name="dwSessionHandle">The session handle.</param>
        /// <param name="pnProcInfoNeeded">
        /// ndicates the number of array elements of type RM_PROCESS_INFO that the caller
        /// must supply in the rgAffectedApps array.
        /// </param>
        /// <param name="pnProcInfo">
        /// On input, indicates the size of the array that is allocated by the caller in the rgAffectedApps array.
        /// On output, indicates the number of elements of the array that were needed.
        /// If this number is less than the number of elements that were actually filled in,
        /// indicates that the buffer returned was not sufficient to hold all of the results.
        /// </param>
        /// <param name="rgAffectedApps">An array that must be allocated by the caller and filled in by Restart Manager.</param>
        /// <param name="lpdwRebootReasons">
        /// The reasons that the application list is not fully populated. For example, this indicates that
        /// the list of processes in rgAffectedApps has been truncated because the list changed while the caller was retrieving the data.
        /// The caller may wish to call <see cref="RmGetList"/> again to retrieve a new list.
        /// </param>
        /// <returns>
        /// If the function succeeds, the return value is ERROR_SUCCESS.
        /// If the function fails, the return value is a system error code.
        /// </returns>
        [DllImport("rstrtmgr.dll", SetLastError = true)]
        private static extern int RmGetList(uint dwSessionHandle, out uint pnProcInfoNeeded, ref uint pnProcInfo, [In, Out] RM_PROCESS_INFO[] rgAffectedApps, ref uint lpdwRebootReasons);

        /// <summary>
        /// The processes using file paths passed in argument.
        /// </summary>
        /// <param name="filePaths">The file paths.</param>
        /// <returns>The list of proccesses using the files.</returns>
        public static IList<Process> GetProcessesUsingFiles(IList<string> filePaths)
        {
            // The session is always ended in finally, even when registering or listing throws.
            // Sessions are a limited system resource.
            uint sessionHandle = CreateSession();
            try
            {
                RegisterResources(filePaths, sessionHandle);
                return GetProcesses(sessionHandle);
            }
            finally
            {
                RmEndSession(sessionHandle);
            }
        }

        /// <summary>
        /// The creates a new Restart Manager Session.
        /// </summary>
        /// <returns>The session handle.</returns>
        /// <exception cref="Win32Exception">If the method fails with an error code.</exception>
        private static uint CreateSession()
        {
            // A fresh GUID key, formatted without dashes, gives each call its own session, so
            // parallel callers do not share state.
            int result = RmStartSession(out uint sessionHandle, 0, Guid.NewGuid().ToString("N"));
            if (result != 0)
            {
                // The Restart Manager functions return their error code directly. The value read
                // here is the thread's last error, which may not match the returned result.
                int errorCode = Marshal.GetLastWin32Error();
                throw new Win32Exception($"Starting Restart Manager Session failed with error code {errorCode}");
            }

            return sessionHandle;
        }

        /// <summary>
        /// Registers resources to be managed with the Restart Manager session.
        /// Then you can call the RmGetList function to get an array of all the applications
        /// and services that are using those resources.
        /// </summary>
        /// <param name="filePaths">The file paths.</param>
        /// <param name="sessionHandle">The session handle.</param>
        /// <exception cref="Win32Exception">If the method fails with an error code.</exception>
        private static void RegisterResources(IList<string> filePaths, uint sessionHandle)
        {
            // Copied into an array because the native call takes an array of strings. An empty
            // list registers no files, so the listing finds no processes.
            var fpStrings = new string[filePaths.Count];
            filePaths.CopyTo(fpStrings, 0);
            int result = RmRegisterResources(sessionHandle, (uint)fpStrings.Length, fpStrings, 0, null, 0, null);
            if (result != 0)
            {
                int errorCode = Marshal.GetLastWin32Error();
                throw new Win32Exception($"Registering resources in Restart Manager failed with error code {errorCode}");
            }
        }

        /// <summary>
        /// Gets an array that contains all the applications and services that are using
        /// the resources that you register by using the RmRegisterResources function.
        /// </summary>
        /// <param name="sessionHandle">The session handle.</param>
        /// <returns>The list of processes using the files.</returns>
        /// <exception cref="Win32Exception">if the method failed with an error code.</exception>
        private static List<Process> GetProcesses(uint sessionHandle)
        {
            const int ERROR_MORE_DATA = 234;
            const int ERROR_SUCCESS = 0;

            var processes = new List<Process>();

            // Get the buffer size needed to get the list of processes using the files.
            const uint procInfo = 0;
            uint procInfoNeeded = procInfo;
            uint procIndex = procInfo;
            uint rebootReasons = RmRebootReasonNone;
            int result = RmGetList(sessionHandle, out procInfoNeeded, ref procIndex, null, ref rebootReasons);

            // A result of success on the first call means no process holds the files, and the
            // empty list is returned.
            if (result == ERROR_MORE_DATA)
            {
                // Get the processes by providing an array with the number of processes to fill.
                var processInfo = new RM_PROCESS_INFO[procInfoNeeded];
                // On input this is the buffer capacity. On output it is the number of entries
                // actually filled in, and that count is what AddFoundProcesses walks.
                procIndex = (uint)processInfo.Length;
                result = RmGetList(sessionHandle, out procInfoNeeded, ref procIndex, processInfo, ref rebootReasons);

                if (result == ERROR_SUCCESS)
                {
                    AddFoundProcesses(procIndex, processes, processInfo);
                }
                else
                {
                    int errorCode = Marshal.GetLastWin32Error();
                    throw new Win32Exception($"Getting list by Restart Manager failed with error code {errorCode}");
                }
            }
            else if (result != ERROR_SUCCESS)
            {
                int errorCode = Marshal.GetLastWin32Error();
                throw new Win32Exception($"Getting list by Restart Manager failed with error code {errorCode}");
            }

            return processes;
        }

        /// <summary>
        /// Adds found processes using files to the provided processes list.
        /// </summary>
        /// <param name="pnProcInfo">
        /// On input, the number of elements allocated by the caller for the rgAffectedApps array.
        /// </param>
        /// <param name="processes">
        /// The list of processes to be filled.
        /// </param>
        /// <param name="processInfo">
        /// An array that is allocated by the caller and filled in by Restart Manager.
        /// </param>
        private static void AddFoundProcesses(uint pnProcInfo, List<Process> processes, RM_PROCESS_INFO[] processInfo)
        {
            // Only the entries the second call reported are read, which may be fewer than the
            // array length.
            for (int i = 0; i < pnProcInfo; i++)
            {
                try
                {
                    // A process can exit between the listing and this lookup. GetProcessById then
                    // throws ArgumentException, and that entry is skipped.
                    processes.Add(Process.GetProcessById(processInfo[i].Process.dwProcessId));
                }
                catch (ArgumentException)
                {
                    // The process is no longer running.
                }
            }
        }

        /// <summary>
        /// A description of a process that can be restarted by using the Restart Manager.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        private struct RM_PROCESS_INFO
        {
            /// <summary>
            /// An RM_UNIQUE_PROCESS structure
            /// </summary>
            public RM_UNIQUE_PROCESS Process;

            /// <summary>
            /// Fixed-size inline character arrays, so the struct layout matches the native
            /// structure. Changing these sizes breaks marshalling.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = CCH_RM_MAX_APP_NAME + 1)]
            public string strAppName;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = CCH_RM_MAX_SVC_NAME + 1)]
            public string strServiceShortName;

            public RM_APP_TYPE ApplicationType;

            public uint AppStatus;

            public uint TSSessionId;

            /// <summary>
            /// Marshalled as a 4-byte Win32 BOOL to match the native field size.
            /// </summary>
            [MarshalAs(UnmanagedType.Bool)]
            public bool bRestartable;
        }

        /// <summary>
        /// A structure that identifies a process.
        /// </summary>
        private struct RM_UNIQUE_PROCESS
        {
            /// <summary>
            /// The process ID.
            /// </summary>
            public int dwProcessId;

            /// <summary>
            /// The creation time of process.
            /// </summary>
            public System.Runtime.InteropServices.ComTypes.FILETIME ProcessStartTime;
        }
    }
}
