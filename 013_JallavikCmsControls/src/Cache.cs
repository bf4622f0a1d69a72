/*
 * Wraps the shared application cache for server controls and decides, from app settings and the
 * login cookie, whether control output may be cached. Every read and write first checks RunTime,
 * which is true only when AppSettings has entries, so with no configuration reads return null and
 * writes do nothing. The PutCache overloads forward to ApplicationCache.Insert, IsCached is built
 * on GetCache, and CacheLevel and Cacheable read the ek_CacheControls setting.
 */
using System;
using System.Web;
using System.Web.Caching;
using System.Configuration;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls
{
	static class Cache
	{
        [Obsolete("Please use Jallavik.Cms.Common.Cache.Application<T>.Get method")]
		public static object GetCache(string identifier)
		{
			object tmpobj = null;

			if (RunTime ==true)
			{
				tmpobj = Jallavik.Cms.Common.Cache.ApplicationCache.Get<object>(identifier);
			}
			return tmpobj;	
		}

        [Obsolete("Please use Jallavik.Cms.Common.Cache.Application<T>.Insert method")]
		public static void PutCache(string identifier, object cacheitem)
		{
			if (RunTime ==true)
			{
				Jallavik.Cms.Common.Cache.ApplicationCache.Insert(identifier, cacheitem);
			}
		}

        [Obsolete("Please use Jallavik.Cms.Common.Cache.Application<T>.Insert method")]
		public static void PutCache(string identifier, object cacheitem, string dependency)
		{
			if (RunTime ==true)
			{
				Jallavik.Cms.Common.Cache.ApplicationCache.Insert(identifier, cacheitem, dependency);
			}
		}

        [Obsolete("Please use Jallavik.Cms.Common.Cache.Application<T>.Insert method")]
		public static void PutCache(string identifier, object cacheitem, double seconds)
		{
			// A zero or negative lifetime stores nothing, so PutCache(key, item, 0) leaves the
			// cache untouched.
			if (RunTime == true && seconds > 0) 
			{
				Jallavik.Cms.Common.Cache.ApplicationCache.Insert(identifier, cacheitem, seconds);
			}
		}

		public static int CacheLevel()
		{
			// A missing key yields null and falls to the default, as does any value other than "1"
			// or "2", so "3" also gives 0.
			switch (System.Configuration.ConfigurationManager.AppSettings["ek_CacheControls"])
			{
				case "2":
					return 2;
				case "1":
					return 1;
				default:
					return 0;
			}
		}

		public static bool Cacheable()
		{
			bool cache= false;
			try
			{
				// A missing ek_CacheControls key reads as null, which is not "0", so caching stays
				// on unless the setting is exactly "0".
				if (System.Configuration.ConfigurationManager.AppSettings.Count > 0 && System.Configuration.ConfigurationManager.AppSettings["ek_CacheControls"] != "0")
				{
					cache = true;
					// Any ecm cookie whose user_id is not "0" marks a logged-in visitor, and that
					// visitor's output is not cached.
					if (Jallavik.Cms.CommonApiBase.GetEcmCookie() != null && Jallavik.Cms.CommonApiBase.GetEcmCookie()["user_id"] != "0")
					{
						cache = false;
					}
				}
			}
			catch
			{// app.config missing
			}
			return cache;
		}

		public static bool Cacheable(bool forcelogin)
		{
			bool cache= false;
			try
			{
                if (System.Configuration.ConfigurationManager.AppSettings.Count > 0 && System.Configuration.ConfigurationManager.AppSettings["ek_CacheControls"] != "0")
				{
					cache = true;
					// Here the cookie is read from the current request and checked only when
					// forcelogin is true; without forcelogin a logged-in visitor still gets
					// cacheable output.
					if (forcelogin && System.Web.HttpContext.Current.Request.Cookies["ecm"] != null && System.Web.HttpContext.Current.Request.Cookies["ecm"]["user_id"] != "0")
					{
						cache = false;
					}
				}
			}
			catch
			{// app.config missing
			}
			return cache;
		}

		public static bool IsCached(string identifier)
		{
			bool iscache= false;
			if (RunTime == true)
			{
				if (GetCache(identifier) != null)
				{
					iscache = true;
				}
			}
			return iscache;
		}

		static bool RunTime
		{
			get {return !DesignTime; }
		}

		/// <summary>
		/// Design time is inferred solely from an empty AppSettings collection.
		/// </summary>
		static bool DesignTime
		{
			get { if (ConfigurationManager.AppSettings.Count == 0) { return true; } return false; }
		}
	}

    
}
