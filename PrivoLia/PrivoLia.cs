using System;
using System.Diagnostics;

using NetFwTypeLib;

namespace PrivoLia
{

    public class PrivoLia
    {
        private const string PROGID_AUTHORIZED_APPLICATION = "HNetCfg.FwAuthorizedApplication";
        private const string PROGID_OPEN_PORT = "HNetCfg.FWOpenPort";

        /// <summary>
        /// Fetch an instance of firewall manager
        /// </summary>
        public static INetFwMgr GetFirewallManager()
        {
            // The manager is created from its class id; the as cast yields null if the object
            // lacks INetFwMgr.
            Type objectType = Type.GetTypeFromCLSID(new Guid("{304CE942-6E39-40D8-943A-B913C40C9CD4}"));
            return Activator.CreateInstance(objectType) as INetFwMgr;
        }
        public bool AuthorizeProgram(string title, string path, NetFwTypeLib.NET_FW_SCOPE_ scope, NetFwTypeLib.NET_FW_IP_VERSION_ ipver)
        {
            Type type = Type.GetTypeFromProgID(PROGID_AUTHORIZED_APPLICATION);
            INetFwAuthorizedApplication app = Activator.CreateInstance(type) as INetFwAuthorizedApplication;
            app.Name = title;
            app.ProcessImageFileName = path;
            app.Scope = scope;
            app.IpVersion = ipver;
            // The entry is added already enabled, so the program is let through as soon as Add
            // succeeds.
            app.Enabled = true;

            INetFwMgr fwMgr = GetFirewallManager();
            try
            {
                // The rule is added to the current profile only, so other firewall profiles keep
                // their own lists.
                fwMgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Add(app);
            }
            catch (Exception ex)
            {
                Trace.Write(ex.Message);
                throw ex;
            }

            // Only true is ever returned here; a failure reaches the caller as the rethrown
            // exception.
            return true;

        } // AuthorizeProgram



        /// <summary>
		/// Unauthorize a program from accessing the network 
        /// </summary>
        /// <param name="ProcessImageFileName">path\programName</param>
        public bool UnAuthorizeProgram(string ProcessImageFileName)
        {
            NetFwTypeLib.INetFwMgr fwMgr = GetFirewallManager();

            try
            {
                // Entries are keyed by image file path, not by the display name given to
                // AuthorizeProgram.
                fwMgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Remove(ProcessImageFileName);
            }
            catch (Exception ex)
            {
                Trace.Write(ex.Message);
                throw ex;
            }

            return true;
        } // UnAuthorizeProgram



        public bool GloballyOpenPort(string title, int portNo, NetFwTypeLib.NET_FW_SCOPE_ scope, NetFwTypeLib.NET_FW_IP_PROTOCOL_ protocol, NetFwTypeLib.NET_FW_IP_VERSION_ ipVersion)
        {


            Type type = Type.GetTypeFromProgID(PROGID_OPEN_PORT);
			INetFwOpenPort openPort = Activator.CreateInstance(type) as INetFwOpenPort;

			openPort.Name = title;
            openPort.Port = portNo;
            openPort.Scope = scope;
            openPort.Protocol = protocol;
            openPort.IpVersion = ipVersion;

            INetFwMgr fwMgr = GetFirewallManager();
            try
            {
                // Entries here apply to any program on this port, unlike the per-program list used
                // by AuthorizeProgram.
                fwMgr.LocalPolicy.CurrentProfile.GloballyOpenPorts.Add(openPort);
                return true;
            }
            catch(Exception)
            {
                // Unlike AuthorizeProgram, a failure here is reported as false rather than thrown.
                return false;
            }

        } // GloballyOpenPort

        /// <summary>
        /// Check if a particular port is open. 
        /// The port is determined by the port number (portNo) and the localAddress. 
        /// The imageName is used to determine the application that wants to utilize that port. 
        /// </summary>
        /// <param name="imageName">Full path of the program to look for.</param>
        /// <param name="ipver">IP version to check.</param>
        /// <param name="portNo">Port number to use for lookup.</param>
        /// <param name="localAddress">Local IP address, or null for any.</param>
        /// <param name="protocol">Type of packet, usually TCP or UDP.</param>
        /// <returns>true if port is open, false otherwise.</returns>
        public bool VerifyOpenPort(string imageName, NetFwTypeLib.NET_FW_IP_VERSION_ ipver, int portNo, string localAddress, NetFwTypeLib.NET_FW_IP_PROTOCOL_ protocol)
        {
            INetFwMgr fwMgr = GetFirewallManager();
            try
            {
                object allowed = false;
                object restricted = true;
                // allowed comes back as a COM VARIANT, hence object and the cast. The starting
                // values are overwritten by the call, and a failed call or cast falls to the catch
                // and reads as not allowed.
                fwMgr.IsPortAllowed(imageName, ipver, portNo, localAddress, protocol, out allowed, out restricted);
                return (bool)allowed;
            }
            catch (Exception)
            {
                return false;
            }

        } // VerifyOpenPort



        /// <summary>
        /// Query the status of the firewall.
        /// </summary>
        /// <returns>true if active, false otherwise.</returns>
        public bool FirewallEnabled()
        {
            NetFwTypeLib.INetFwMgr fwMgr = GetFirewallManager();
            try
            {
                return fwMgr.LocalPolicy.CurrentProfile.FirewallEnabled;
            }
            catch (Exception ex)
            {
                Trace.Write(ex.Message);
                // A failed query also yields false, so false can mean either switched off or
                // unreadable.
                return false;
            }

        } // FirewallEnabled



    }

}
