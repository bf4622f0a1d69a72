/*
 * Adds two user-finding terms, a name and a location, to the generic map search request.
 */
namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Container to store generic request parameters
	/// </summary>
	internal class MapFindUserSearchRequest: MapSearchRequest
	{
		/// <summary>
		/// Both fields start empty rather than null, so reading a property before it is set gives
		/// an empty string.
		/// </summary>
		private string _name = string.Empty;
		private string _location = string.Empty;

		public MapFindUserSearchRequest()
		{
		}

		public string FindName
		{
			get{return _name;}
			set{_name = value;}
		}

		public string FindLocation
		{
			get{return _location;}
			set{_location = value;}
		}
	}

}
