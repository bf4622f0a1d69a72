using System;
using System.Collections.Generic;

namespace Jallavik.Cms.DataIO
{
	/// <summary>
	/// This static class creates an instance of the appopriate DAL type from a dictionary of preconfigured object-to-DAL mappings.
	/// </summary>
	public static class GenericDALFactory<C, U> where C : ICmsDataObject
	{
		/// <summary>
		/// This dictionary holds the predefined mappings between Cms Objects and DAL types. It is a static singleton and available to all threads
		/// (reading from a dictionary is actually thread-safe)
		/// </summary>
		public static Dictionary<Type, Type> _mapping = new Dictionary<Type, Type>();

		/// <summary>
		/// object used as a synchronization primitive (a "lock") for the _mapping dictionary to make inserting into the dictionary thread-safe.
		/// </summary>
		private static object _object = new object();

		/// <summary>
		/// When set, this replaces the mapping lookup for every call, for example to supply test
		/// doubles. It is static, so it is shared process-wide per type pair.
		/// </summary>
		public static Func<ICMSDataObjectDAL<C, U>> Dispenser { get; set; }

		/// <summary>
		/// Creates a DAL object of the appropriate type given a key type (corresponding to the DataObject type)
		/// </summary>
		/// <param name="requestInfo"></param>
		/// <returns></returns>
		public static ICMSDataObjectDAL<C, U> Get(Jallavik.Cms.Common.EkRequestInformation requestInfo)
		{
			if (Dispenser != null)
			{
				return Dispenser();
			}
			// The mapped DAL type must have a public constructor taking an EkRequestInformation.
			// An unmapped C throws KeyNotFoundException.
			return (ICMSDataObjectDAL<C, U>)Activator.CreateInstance(Mapping[typeof(C)], new object[] { requestInfo });
		}

		/// <summary>
		/// Gets the predefined mappings between Cms Object and DAL types. Uses a Lazy Initialization approach to initialize the dictionary only when needed.
		/// </summary>
		/// <remarks>
		/// Designed like this to support potential Lazy Initialization downstream in projects.
		/// Always looks up original assembly type!
		/// </remarks>
		private static Dictionary<Type, Type> Mapping
		{
			get
			{
				// Double-checked initialization. Readers that skip the lock could still see the
				// dictionary while it is being filled.
				if (_mapping.Count == 0)
				{
					lock (_object)
					{
						if (_mapping.Count == 0)
						{
							// The true argument makes the call throw if the type cannot be loaded,
							// so a missing assembly fails here rather than returning null.
							var daoType = Type.GetType("Jallavik.Cms.DataIO.MailServerDAL, Jallavik.Cms.BusinessObjects", true);
							_mapping.Add(typeof(MailServerData), daoType);
						}
					}
				}
				return _mapping;
			}
		}
	}
}
