namespace Jallavik.Sync.SyncServices
{
    using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
    using Microsoft.Practices.Unity;    // was Microsoft.Practices.ObjectBuilder
	using System;
	using System.Configuration;

	/// <summary>
	/// General class for DataBase connection settings
	/// </summary>
	public class JallavikServiceData : NameTypeConfigurationElement
	{
	    public JallavikServiceData() : base("", typeof(IJallavikService)) {}
        public JallavikServiceData(string name, Type type) : base(name, type) { }

	    /// <summary>
		/// Service Enabled? [has no effect if not named in the default interface list] <see cref="JallavikServiceSettings"/>
		/// </summary>
		[ConfigurationProperty("Enabled", IsRequired=true)]
        public bool Enabled
		{
			get{ return (bool)this["Enabled"]; }
			set{ this["Enabled"] = value; }
		}
	}
}
