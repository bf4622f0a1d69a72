using System;
using System.Runtime.Serialization;
using System.Text;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// This class maintains information the current status
    /// of the server sync service engine.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncStatusInfo
    {
        /// <summary>
        /// These DataMember attributes let WCF send the status to clients.
        /// </summary>
        [DataMember]
        public String StatusCode { get; set; }

        [DataMember]
        public String ErrorMessage { get; set; }

        [DataMember]
        public DateTime DateCreated { get; set; }
        
        [DataMember]
        public String StatusMessage { get; set; }

        [DataMember]
        public StatusType StatusType { get; set; }

        /// <summary>
        /// This method returns a string representation of the sync object.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();

            // Produces a prefix such as "05-03 2:15:07 PM> ". The date has day and month but no
            // year, and the time format follows the current culture.
            sb.Append(string.Format("{0} {1}> ", DateCreated.ToString("dd-MM"), DateCreated.ToLongTimeString()));
            sb.Append(string.Format("StatusCode={0}", StatusCode));
            sb.Append(string.Format(",StatusMessage={0}", StatusMessage));
            sb.Append(string.Format(",ErrorMessage={0}", ErrorMessage));
            // For an int-backed enum the hash code is its numeric value, so the number is written
            // rather than the member name.
            sb.Append(string.Format(",StatusType={0}", StatusType.GetHashCode().ToString()));

            return sb.ToString();
        }
    }
}
