/*
 * Configuration element for polled services that adds a required IntervalSeconds attribute;
 * JallavikServicePollManager multiplies it by 1000 to get a timer period in milliseconds.
 */
namespace Jallavik.Sync.SyncServices
{
    using Microsoft.Practices.Unity;    // was Microsoft.Practices.ObjectBuilder
	using System;
	using System.Configuration;

	public class JallavikServicePollData : JallavikServiceData
	{
		public JallavikServicePollData() : base("", typeof(IJallavikService)) { }
		public JallavikServicePollData(string name, Type type) : base(name, type) { }

		/// <summary>
		/// Interval between polling
		/// </summary>
		[ConfigurationProperty(intervalProperty, IsRequired=true)]
		public int Interval
		{
			get{ return (int)this[intervalProperty]; }
			set{ this[intervalProperty] = value; }
		}
		private const string intervalProperty = "IntervalSeconds";
	}
}
