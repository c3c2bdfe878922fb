using System;
using System.IO.Ports;
using System.Management;
using System.Collections;

namespace CompassDotNetUtil
{
    /// <summary>
    /// With ClassInterfaceType.None, COM clients reach this class only through IAvailableComPorts,
    /// so any new public member must also be declared there to be callable from COM.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CAvailablePorts : IAvailableComPorts
    {
        private string strPort;
        /// <summary>
        /// The names found by the last call to ListAvailablePorts, which starts the list afresh.
        /// </summary>
        private ArrayList arrPorts = new ArrayList();
        /// <summary>
        /// This method retreives the available ports on the user's computer
        /// </summary>
        /// <param name="bIncludeVirtPorts">Whether or not to include virtual ports in the search for ports</param>
        /// <returns>An array of SerialPort structs contining the names of the available ports on the user's computer</returns>
        public SerialPorts[] GetAvailablePorts(bool bIncludeVirtPorts)
        {
            // A false result means the device query raised a ManagementException, and the caller
            // then gets the same single "EMPTY" entry as when no ports exist.
            if (ListAvailablePorts(bIncludeVirtPorts))
            {
                int nCount = arrPorts.Count;
                if (nCount == 0)
                {
                    // A one-element array holding "EMPTY" is returned rather than an empty array,
                    // so callers must test for that name instead of checking for a length of zero.
                    SerialPorts[] ports1 = new SerialPorts[1];
                    ports1[0].PortName = "EMPTY";
                    return ports1;
                }

                SerialPorts[] ports=new SerialPorts[nCount];

                for(int i=0;i<nCount;i++)
                {
                    ports[i].PortName=arrPorts[i].ToString();
                }
                return ports;
            }

            SerialPorts[] ports2=new SerialPorts[1];
            ports2[0].PortName="EMPTY";
            return ports2;
        }

        /// <summary>
        /// Returns a count of the total number of ports that are available on the user's computer
        /// </summary>
        public int GetCountOfPorts
        {
            get
            {
                // This reflects the list after the last search, so it reads zero until
                // GetAvailablePorts or ListAvailablePorts has run.
                return arrPorts.Count;
            }
        }

        /// <summary>
        /// This method retrieves the available serial ports on the user's computer
        /// </summary>
        /// <param name="bIncludeVirtPorts">Whether or not to include virtual ports in the search for ports</param>
        /// <returns>True if the available ports list is built</returns>
        public bool ListAvailablePorts(bool bIncludeVirtPorts)
        {
            try
            {
                this.arrPorts.Clear();
                if(bIncludeVirtPorts)
                {
                    string[] ListPorts=SerialPort.GetPortNames();
                    foreach(string s in ListPorts)
                    {
                        // BinarySearch needs a sorted list, so sorting before every lookup keeps
                        // the duplicate check valid after each Add.
                        this.arrPorts.Sort();
                        if (this.arrPorts.BinarySearch(s) < 0)
                        {
                            this.arrPorts.Add(s);
                        }
                    }
                }
                else
                {
                    using (ManagementObjectSearcher mos = new ManagementObjectSearcher(@"root\cimv2", "SELECT * FROM Win32_PnPEntity"))
                    using (ManagementObjectCollection moc = mos.Get())
                    foreach (ManagementObject mj in moc)
                    using (mj)
                    {
                        // Some devices report no Name, and skipping them avoids calling ToString
                        // on null.
                        if (mj["Name"] != null)
                        {
                            // Devices whose names mention Bluetooth or a BT port are left out, so
                            // only wired or other non-Bluetooth ports are kept in this branch.
                            if (!mj["Name"].ToString().ToLower().Contains("bluetooth") && !mj["Name"].ToString().ToLower().Contains("bt port"))
                            {
                                System.Text.RegularExpressions.Regex myregex = new System.Text.RegularExpressions.Regex("COM[0-9]*",System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                                strPort = (string)mj["Name"];
                                if (myregex.IsMatch(strPort))
                                {
                                    System.Text.RegularExpressions.MatchCollection mymatches = myregex.Matches(strPort);
                                    foreach (System.Text.RegularExpressions.Match myMatch in mymatches)
                                    {
                                        // The first pattern also matches a bare "COM" with no
                                        // digits, so this second test keeps only matches that end
                                        // in a digit, for example "COM3" but not "COM".
                                        if (System.Text.RegularExpressions.Regex.IsMatch(myMatch.ToString(), @"(...[0-9])", System.Text.RegularExpressions.RegexOptions.IgnoreCase))
                                        {
                                            // Unlike the other branch, this path has no duplicate
                                            // check, so the same name can be added more than once.
                                            this.arrPorts.Add(myMatch.Value);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                return true;
            }
            catch (ManagementException)
            {
                return false;
            }
        }
    }

    public struct SerialPorts
    {
        /// <summary>
        /// This field contains the name of a single port on a user's computer
        /// </summary>
        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public String PortName;                       
    }

    /// <summary>
    /// This interface defines the methods that are available to retrieve information about serial ports on a user's computer
    /// </summary>
    public interface IAvailableComPorts
    {
        /// <summary>
        /// This method retreives the available ports on the user's computer
        /// </summary>
        /// <param name="bIncludeVirtPorts">Whether or not to include virtual ports in the search for ports</param>
        /// <returns>An array of SerialPort structs contining the names of the available ports on the user's computer</returns>
        SerialPorts[] GetAvailablePorts(bool bIncludeVirtPorts);

        /// <summary>
        /// Returns the total number of ports that are available on the user's computer
        /// </summary>
        int GetCountOfPorts { get; }
        
    }
}
