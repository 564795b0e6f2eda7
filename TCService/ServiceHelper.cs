/*
 * Controls installed Windows services by name. It starts and stops them with a polling wait, reads
 * their current status, reads the configured start mode through the native QueryServiceConfig
 * call, checks whether they exist and changes the start mode through WMI's Win32_Service class.
 * Each method opens its own ServiceController and closes it on the normal path, so no state
 * carries between calls. Start and stop poll GetServiceState until the wanted status appears or
 * about twenty seconds pass. Failures are rethrown to the caller, except in the existence check,
 * which turns any failure into false.
 */
using System;
using System.ServiceProcess;
using System.Management;
using System.Runtime.InteropServices;
using System.Threading;

namespace TCService
{
    public class ServiceHelper
    {
        /// <summary>
        /// Managed mirror of the native service-configuration record, laid out sequentially with
        /// Unicode strings so Marshal.PtrToStructure can read it from the buffer QueryServiceConfig
        /// fills. The field order must match the native layout; only dwStartType is read here.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        private struct QUERY_SERVICE_CONFIG
        {
            [MarshalAs(UnmanagedType.U4)]
            internal ServiceType dwServiceType;
            [MarshalAs(UnmanagedType.U4)]
            internal ServiceStartMode dwStartType;
            internal int dwErrorControl;
            [MarshalAs(UnmanagedType.LPWStr)]
            internal string lpBinaryPathName;
            [MarshalAs(UnmanagedType.LPWStr)]
            internal string lpLoadOrderGroup;
            internal int dwTagId;
            [MarshalAs(UnmanagedType.LPWStr)]
            internal string lpDependencies;
            [MarshalAs(UnmanagedType.LPWStr)]
            internal string lpServiceStartName;
            [MarshalAs(UnmanagedType.LPWStr)]
            internal string lpDisplayName;
        }

        /// <summary>
        /// Wide-character import; SetLastError lets Marshal.GetLastWin32Error report the failure
        /// code after a false return.
        /// </summary>
        [DllImport("advapi32.dll", EntryPoint = "ChangeServiceConfigW", ExactSpelling = true, SetLastError = true, CharSet = CharSet.Unicode)]
        private static extern bool
        ChangeServiceConfig(
            SafeHandle hService,
            [In, MarshalAs(UnmanagedType.U4)] ServiceType dwServiceType,
            [In, MarshalAs(UnmanagedType.U4)] ServiceStartMode dwStartType,
            Int32 dwErrorControl,
            [In, MarshalAs(UnmanagedType.LPWStr)] string lpBinaryPathName,
            [In, MarshalAs(UnmanagedType.LPWStr)] string lpLoadOrderGroup,
            Int32 lpdwTagId,
            [In, MarshalAs(UnmanagedType.LPWStr)] string lpDependencies,
            [In, MarshalAs(UnmanagedType.LPWStr)] string lpServiceStartName,
            [In, MarshalAs(UnmanagedType.LPWStr)] string lpPassWord,
            [In, MarshalAs(UnmanagedType.LPWStr)] string lpDisplayName);

        /// <summary>
        /// GetServiceStartupMode calls this twice: first with a zero pointer and zero size to learn
        /// the needed byte count through pcbBytesNeeded, then with a buffer of that size.
        /// </summary>
        [DllImport("advapi32.dll", EntryPoint = "QueryServiceConfigW", ExactSpelling = true, SetLastError = true, CharSet = CharSet.Unicode)]
        static extern bool
        QueryServiceConfig(SafeHandle hService,
            IntPtr lpServiceConfig,
            int cbBufSize,
            out int pcbBytesNeeded);

        /// <summary>
        /// Start a windows service
        /// </summary>
        /// <param name="ServiceName"></param>
        public void StartService(string ServiceName)
        {
            // Delegates to the overload, passing a one-element array holding an empty string as
            // the start arguments.
            string[] args = { "" };
            StartService(ServiceName, args);
        }

        /// <summary>
        /// Start a windows service
        /// </summary>
        /// <param name="ServiceName"></param>
        public void StartService(string ServiceName, string[] args)
        {
            try {
                ServiceController _service = new ServiceController(ServiceName);

                //Start the service and wait until its running
                _service.Start(args);
                // Polls once per second, up to 20 times, so the wait is capped at roughly 20
                // seconds. Reaching the cap ends the loop with no error, so the caller gets the
                // same outcome as a start that succeeded. The sleep follows every read, including
                // the one that sees Running, so even a quick start waits at least one second.
                ServiceControllerStatus _status = ServiceControllerStatus.Stopped;
                int _count = 0;
                do {
                    _status = GetServiceState(ServiceName);
                    Thread.Sleep(1000);
                    _count += 1;

                } while (_status != ServiceControllerStatus.Running && _count < 20);
                _service.Close();
            } catch (Exception _e) {
                throw _e;
            }
        }

        /// <summary>
        /// Stop a windows service
        /// </summary>
        /// <param name="ServiceName"></param>
        public void StopService(string ServiceName)
        {
            try {
                ServiceController _service = new ServiceController(ServiceName);

                //Stop the service and wait until its stopped
                _service.Stop();
                // Uses the same capped once-per-second polling as StartService, this time waiting
                // for Stopped.
                ServiceControllerStatus _status = ServiceControllerStatus.Running;
                int _count = 0;
                do {
                    _status = GetServiceState(ServiceName);
                    Thread.Sleep(1000);
                    _count += 1;

                } while (_status != ServiceControllerStatus.Stopped && _count < 20);
                _service.Close();
            } catch (Exception _e) {
                
                throw _e;
            }
        }

        /// <summary>
        /// Get current status of a windows service
        /// </summary>
        /// <param name="ServiceName"></param>
        public ServiceControllerStatus GetServiceState(string ServiceName)
        {
            try {
                // Reads Status once from a fresh controller; if the name matches no installed
                // service, the Status read throws and the exception is passed on.
                ServiceController _service = new ServiceController(ServiceName);
                ServiceControllerStatus _status = _service.Status;
                _service.Close();
                return _status;
            } catch (Exception _e) {
                
                throw _e;
            }
        }


        /// <summary>
        /// Get the configured startmode for a service
        /// </summary>
        /// <param name="ServiceName"></param>
        public ServiceStartMode GetServiceStartupMode(string ServiceName)
        {
            try {
                ServiceController _service = new ServiceController(ServiceName);
                Int32 bufSize = 0;
                // This first call only asks for the required size, written to bufSize. Its return
                // value is not checked, because the last error code decides the next step.
                bool _status = QueryServiceConfig(_service.ServiceHandle, IntPtr.Zero, 0, out bufSize);

                int _error = Marshal.GetLastWin32Error();
                // Continues only when the last error is 0 or 122; any other code throws the
                // exception in the else branch.
                if (_error == 0 || _error == 122) {
                    IntPtr _buffer = IntPtr.Zero;
                    try {
                        // Allocates exactly the reported size and repeats the call; bufSize is
                        // overwritten with the count the second call reports.
                        _buffer = Marshal.AllocCoTaskMem(bufSize);
                        _status = QueryServiceConfig(_service.ServiceHandle, _buffer, bufSize, out bufSize);
                        if (_status) {
                            // The string fields point into the same unmanaged buffer, so this copy
                            // must happen before the finally frees it.
                            QUERY_SERVICE_CONFIG _config = (ServiceHelper.QUERY_SERVICE_CONFIG)Marshal.PtrToStructure(_buffer, typeof(ServiceHelper.QUERY_SERVICE_CONFIG));
                            return _config.dwStartType;
                        } else
                            _error = Marshal.GetLastWin32Error();
                    } finally {
                        // Runs on every path, including the early return, so the buffer is freed
                        // exactly once and the controller closed; FreeCoTaskMem accepts IntPtr.Zero
                        // if allocation never happened.
                        Marshal.FreeCoTaskMem(_buffer);
                        _service.Close();
                    }
                } else
                    throw new Exception("QueryServiceConfig failed");
                // Reached only when the second QueryServiceConfig returns false; _error holds its
                // code but is not put into the message.
                throw new Exception("QueryServiceConfig failed");


            } catch (Exception _e) {
                
                throw _e;
            }
        }

        /// <summary>
        /// Return true if a specific service exists
        /// </summary>
        /// <param name="ServiceName"></param>
        public bool CheckIfServiceExists(string ServiceName)
        {
            try {
                // Any exception here, such as reading Status for a name no installed service has,
                // is taken to mean the service does not exist.
                ServiceController _service = new ServiceController(ServiceName);
                ServiceControllerStatus _status = _service.Status;
                _service.Close();
                return true;
            } catch {
                return false;
            }
        }


        /// <summary>
        /// Set start mode of a windows service
        /// </summary>
        /// <param name="ServiceName"></param>
        /// <param name="StartMode"></param>
        public void SetServiceState(string ServiceName, ServiceStartMode StartMode)
        {
            try {
                ServiceController _service = new ServiceController(ServiceName);
                // Escapes the controller's canonical name for the quoted key of a WMI object path
                // by doubling backslashes and escaping single quotes, so a'b becomes a\'b.
                string _name = _service.ServiceName.Replace("\\", "\\\\").Replace("'", "\\'");
                _service.Close();
                ManagementPath p = new ManagementPath("Win32_Service.Name='" + _name + "'");
                ManagementObject mo = new ManagementObject(p);
                // Invokes ChangeStartMode on the WMI service object, with the enum value as its
                // single argument.
                mo.InvokeMethod("ChangeStartMode", new object[] { StartMode });
            } catch (Exception _e) {
                
                throw _e;
            }
        }
    }
}
