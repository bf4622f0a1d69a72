/*
 * Builds an identifier for this host from its host name and the MAC address of the first Ethernet
 * adapter that is up, in the form "name (MAC=001122AABBCC)".
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using Jallavik.WindowsServices.Common;
    using System.Net.NetworkInformation;

    public static class NetworkHelper
    {
        #region private fields
        /// <summary>
        /// Caches the first lookup. Once set, even to "MAC=Unknown", the adapters are never queried
        /// again in this process.
        /// </summary>
        private static string _macAddress = "";
        #endregion

        public static string GetLocalHostUniqueIdentifier()
        {
            return ServiceConfiguration.GetHostName() + " (" + GetLocalHostMacAddress() + ")";
        }

        public static string GetLocalHostMacAddress()
        {
            if (!String.IsNullOrEmpty(_macAddress))
            {
                return _macAddress;
            }

            NetworkInterface[] networkCards = NetworkInterface.GetAllNetworkInterfaces();
            foreach (NetworkInterface networkCard in networkCards)
            {
                // Wireless, loopback and down adapters are skipped, so which MAC is chosen depends
                // on adapter state when the first lookup runs.
                if (networkCard.NetworkInterfaceType == NetworkInterfaceType.Ethernet && networkCard.OperationalStatus == OperationalStatus.Up)
                {
                    _macAddress = "MAC=" + networkCard.GetPhysicalAddress().ToString();
                    break;
                }
            }

            if (String.IsNullOrEmpty(_macAddress))
            {
                _macAddress = "MAC=Unknown";
            }

            return _macAddress;
        }
    }
}
