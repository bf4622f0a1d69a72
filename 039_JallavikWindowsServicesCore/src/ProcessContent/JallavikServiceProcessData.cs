/*
 * Configuration element for the process service that adds a required AbsoluteTime string on top of
 * JallavikServiceData; the event manager's StartService reads it and ResetTime splits it on '|'.
 */
using System;
using System.Configuration;
using Jallavik.Sync.SyncServices;

namespace Jallavik.WindowsServices.Core.ProcessContent
{
    [Serializable]
    public class JallavikServiceProcessData : JallavikServiceData
    {
        /// <summary>
        /// The parameterless form uses an empty name and IJallavikService as the type.
        /// </summary>
        public JallavikServiceProcessData()
            : base("", typeof(IJallavikService))
        {
        }

        public JallavikServiceProcessData(string name, Type type) 
            : base(name, type)
        {

        }
    
        /// <summary>
        /// Absolute Daily Start Time
        /// </summary>
        [ConfigurationProperty("AbsoluteTime", IsRequired = true)]
        public string AbsoluteTime
        {
            get
            {
                // Reads from the base element's property bag under the key "AbsoluteTime", the
                // same key the setter writes.
                return (string)this["AbsoluteTime"];
            }
            set
            {
                this["AbsoluteTime"] = value;
            }
        }
    }
}
