/*
 * Finds the COM port number of the first error-free Plug and Play device whose description
 * contains a given text, using a WMI query, and lists the serial port names the system reports.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantevan
{
    internal class lantevanLib_RegisteryHandling
    {
        protected internal string SearchSerialPortWithFriendlyName_V001(string FriendlyName, System.Exception ex = null)
        {

            // Port lasketaan WMI moduleista

            using var searcher = new System.Management.ManagementObjectSearcher(@"root\CIMV2", "SELECT * FROM Win32_PnPEntity WHERE ConfigManagerErrorCode = 0");
            string Port = "";
            try
            {
                using var devices = searcher.Get();
                foreach (System.Management.ManagementObject queryObj in devices)
                {
                    // A device without a Caption or Description is passed over.
                    if (Convert.ToString(queryObj["Caption"]).Contains("(COM") & Convert.ToString(queryObj["Description"]).Contains(FriendlyName))
                    {
                        // Splitting on the parentheses isolates "COM5" from "USB Serial Port
                        // (COM5)". Mid from position 4 then drops "COM" and keeps "5". If several
                        // pieces contain "COM", the last one wins.
                        string[] split = queryObj["Caption"].ToString().Split(new[] { '(', ')' });
                        for (int i = 0, loopTo = split.Count() - 1; i <= loopTo; i++)
                        {
                            if (split[i].Contains("COM"))
                            {
                                Port = Strings.Mid(split[i], 4);
                            }
                        }

                        // Only the first matching device is used, even when its caption yields no
                        // "COM" piece.
                        break;
                    }
                }
            }
            catch (Exception ex2)
            {
                ProjectData.SetProjectError(ex2);
                if (ex != null)
                {
                    ex = ex2;
                }
                ProjectData.ClearProjectError();
            }

            // Returns "" when no device matches or the query throws, so callers must treat an
            // empty string as "not found".
            return Port;
        }

        protected internal void GetSerialPorts_V001(ref string[] ports)
        {
            // The caller's array is replaced, not filled, and the names come in whatever order
            // GetPortNames gives.
            ports = System.IO.Ports.SerialPort.GetPortNames();
        }
    }
}
