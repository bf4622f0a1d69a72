using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Widget.Multivariate;
using System.Web;

using Newtonsoft.Json;

namespace Jallavik.Cms.Widget.Multivariate
{
	/// <summary>
	/// Handles the multivariate combinations of pages on a site
	/// <para>v.0.1</para>
	/// </summary>
	public class MultivariateCookieHandler
	{
		/// <summary>
		/// Always reads the current request, so these helpers work only inside an HTTP request.
		/// </summary>
		static HttpRequest _request { get { return HttpContext.Current.Request; } }
		static HttpResponse _response { get { return HttpContext.Current.Response; } }

		/// <summary>
		/// Retrieve the combination of the given page in context to any targeted page in the browsing session.
		/// </summary>
		/// <param name="experimentPageId">The ID of the experiment target page</param>
		/// <param name="targetPageId">The ID of the parent page</param>
		/// <returns></returns>
		public static Combination GetPageCombination(long experimentPageId, long targetPageId)
		{
			//grab all cookies
			List<Combination> combinations = GetCombinations(targetPageId);
			//find our specific one
			return combinations.Find(c => c.ExperimentPageID == experimentPageId);
		}

		/// <summary>
		/// Set the combination for a given page
		/// </summary>
		/// <param name="targetPageId"></param>
		/// <param name="combination"></param>
		public static void SetPageCombination(long targetPageId, Combination combination)
		{
			//retrieve current settings
			TrackingCookie tck = new TrackingCookie();
			// Starts from the request's cookie, so earlier SetPageCombination calls in the same
			// request are not seen and the last call wins.
			tck.Combinations = GetCombinations(targetPageId);

			//add the provided one, either by adding new or updating existing
			int index = tck.Combinations.FindIndex(c =>
							c.ExperimentPageID == combination.ExperimentPageID);
			
			// An entry matches when the experiment page agrees;
			// a new GUID for the same page replaces the existing entry.
			if (index >= 0)
				tck.Combinations[index] = combination;
			else
				tck.Combinations.Add(combination);

			//write out to cookies
			_response.Cookies.Remove(GetTrackingCookieName(targetPageId));
			// The old response cookie is removed first so only one cookie with this name is sent;
			// it has no expiry, so it lasts for the browser session.
			_response.Cookies.Add(CreateTrackingCookie(targetPageId, tck));
		}

		/// <summary>
		/// Retrieve the current combination for all targets on a given page
		/// </summary>
		/// <param name="targetPageId">The parent page ID</param>
		/// <returns></returns>
		public static List<Combination> GetCombinations(long targetPageId)
		{
			// A cookie with no value yields a null TrackingCookie, and reading its Combinations
			// then throws, which the catch below turns into an empty list.
			HttpCookie cookie = _request.Cookies[GetTrackingCookieName(targetPageId)];

			//quick sanity check
			if (cookie == null)
				return new List<Combination>();
				
			//try to deserialize
			try
			{
				TrackingCookie tck = JsonConvert.DeserializeObject<TrackingCookie>(cookie.Value);
				// Valid JSON without a "c" field keeps the initialiser's empty list.
				return tck.Combinations;
			}
			catch (Exception)
			{
				//problems deserializing; dump it all and start a new cookie
				return new List<Combination>();
			}
		}

		/// <summary>
		/// Get the name of the tracking cookie for the given page
		/// </summary>
		/// <param name="targetPageId"></param>
		/// <returns></returns>
		static string GetTrackingCookieName(long targetPageId)
		{
			// The cookie name is just the page ID, for example page 42 gives the cookie "42".
			return targetPageId.ToString();
		}

		/// <summary>
		/// Get either the specified, or a new cookie
		/// Doesn't write cookie integrity data into stream
		/// </summary>
		/// <param name="targetPageId"></param>
		/// <returns></returns>
		static HttpCookie GetTrackingCookie(long targetPageId)
		{
			// Unlike GetCombinations, this falls back to an empty tracking cookie that is not
			// added to the response.
			HttpCookie cookie = _request.Cookies[GetTrackingCookieName(targetPageId)];
			if (cookie == null)
			{
				cookie = CreateTrackingCookie(targetPageId, new TrackingCookie());
			}

			return cookie;
		}

		/// <summary>
		/// Create a new HTTP cookie from a tracking cookie structure, specifying the target page
		/// </summary>
		/// <param name="targetPageId"></param>
		/// <param name="trackingCookie"></param>
		/// <returns></returns>
		static HttpCookie CreateTrackingCookie(long targetPageId, TrackingCookie trackingCookie)
		{
			// The value is raw JSON, not encoded or signed, so clients can read and change it.
			return new HttpCookie(GetTrackingCookieName(targetPageId), trackingCookie.ToJSON());
		}
	}

	/// <summary>
	/// LEGACY:
	/// This class is the plain text representation of all of our tracking data
	/// for a specific page.
	/// 
	/// It can be either written to or recovered from a given HttpCookie.
	/// 
	/// One such object is created per page in the browsing session, and the ID's of the combinations are loaded.
	/// 
	/// </summary>
	[JsonObject]
	class TrackingCookie
	{
		/// <summary>
		/// Short JSON names keep the cookie small; renaming them makes existing cookies unreadable.
		/// </summary>
		[JsonProperty("c")]
		public List<Combination> Combinations = new List<Combination>();

		/// <summary>
		/// Output this cookie as a JSON object
		/// </summary>
		/// <returns></returns>
		public string ToJSON()
		{
			return JsonConvert.SerializeObject(this);
		}
	}

	[JsonObject]
	public class Combination
	{
		[JsonProperty("uid")]
		public string UserGuid;
		
		[JsonProperty("pid")]
		public long ExperimentPageID;
		
		[JsonProperty("c")]
		public bool IsConverted;
		
		[JsonProperty("g")]
		public string CombinationGuid;
		
		[JsonProperty("v")]
		public List<Variant> Variants;

		public static Combination Current
		{
			// Request items are per request, so each request sees only its own combination.
			get { return HttpContext.Current.Items["multivariate-combination"] as Combination; }
			set { HttpContext.Current.Items["multivariate-combination"] = value; }
		}
	}


	/// <summary>
	/// Core assistant functions that are not specifically related
	/// to multivariate application
	/// </summary>
	class Functional
	{
		/// <summary>
		/// Perform a reduction on an array using a provided Functional Delegate
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="val"></param>
		/// <param name="fn"></param>
		/// <returns></returns>
		public static T Reduce<T>(T[] val, ReduceDelegate<T> fn)
		{
			// An empty array throws IndexOutOfRangeException; a single element is returned without
			// calling fn.
			T aggregate = val[0];//assumes array has at least one element
			for (int i = 1; i < val.Length; i++)
				aggregate = fn(aggregate, val[i]);

			return aggregate;
		}


		/// <summary>
		/// Perform a reduction on a list using a provided Functional Delegate
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="val"></param>
		/// <param name="fn"></param>
		/// <returns></returns>
		public static T Reduce<T>(List<T> val, ReduceDelegate<T> fn)
		{
			// An empty list throws ArgumentOutOfRangeException; fn folds from left to right, for
			// example [1,2,3] with + gives (1+2)+3.
			T aggregate = val[0];//assumes array has at least one element
			for (int i = 1; i < val.Count; i++)
				aggregate = fn(aggregate, val[i]);

			return aggregate;
		}

		/// <summary>
		/// Describes methods that are "Functionally Reducible;" eg, those that perform
		/// operations of the form: R = F x X, where X is the dataset and F denotes
		/// a function upon those data
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <returns></returns>
		public delegate T ReduceDelegate<T>(T left, T right);
	}
}
