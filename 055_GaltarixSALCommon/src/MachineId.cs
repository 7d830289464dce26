using System.Collections.Generic;
using System.Net.NetworkInformation;

namespace Galtarix.SAL.Common
{
    public static class MachineId
    {
        /// <summary>The hardware addresses of this machine's network adapters, loopback left out; a new list on each call.</summary>
        public static List<string> MacAddresses
        {
            get
            {
                var addresses = new List<string>();
                foreach (NetworkInterface adapter in NetworkInterface.GetAllNetworkInterfaces())
                {
                    string address = adapter.GetPhysicalAddress().ToString();
                    if (adapter.NetworkInterfaceType != NetworkInterfaceType.Loopback && address.Length > 0 && !addresses.Contains(address))
                    {
                        addresses.Add(address);
                    }
                }
                return addresses;
            }
        }
    }
}
