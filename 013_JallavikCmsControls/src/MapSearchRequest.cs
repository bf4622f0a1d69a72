using System;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Container to store generic request parameters
	/// </summary>
	internal class MapSearchRequest
	{
		public MapSearchRequest()
		{
		}
		/// <summary>
		/// Address in which to center the search.
		/// </summary>
		public string SearchAddress
		{
			get
			{
				return _addr;
			}
			set
			{
				_addr = value;
			}
		}
		/// <summary>
		/// LatLon to center the search on.
		/// </summary>
		public LatLon CenterLatLon
		{
			get
			{
				return _loclatlon;
			}
			set
			{
				_loclatlon = value;
			}
		}
		/// <summary>
		/// TopLeft LatLon for search bounding.
		/// </summary>
		public LatLon TopLeftLatLon
		{
			get
			{
				return _topleftlatlon;
			}
			set
			{
				_topleftlatlon = value;
			}
		}
		/// <summary>
		/// BottomRight LatLon for search bounding.
		/// </summary>
		public LatLon BottomRightLatLon
		{
			get
			{
				return _bottomrightlatlon;
			}
			set
			{
				_bottomrightlatlon = value;
			}
		}
		/// <summary>
		/// Page index of results
		/// </summary>
		public int PageIndex
		{
			get
			{
				return _pageindex;
			}
			set
			{
				_pageindex = value;
			}
		}
		/// <summary>
		/// Category term for search
		/// </summary>
		public string Category
		{
			get
			{
				return _category;
			}
			set
			{
				_category = value;
			}
		}
		/// <summary>
		/// Event time
		/// </summary>
		public MapTime Time
		{
			get
			{
				return _maptime;
			}
			set
			{
				_maptime = value;
			}
		}
		private string _addr;
		private LatLon _loclatlon;
		private LatLon _topleftlatlon;
		private LatLon _bottomrightlatlon;
		private int _pageindex;
		/// <summary>
		/// Starts empty rather than null so the category can be used without a null check; address
		/// and time have no such default.
		/// </summary>
		private string _category = "";
		private MapTime _maptime;
	}

	/// <summary>
	/// Simple ordered pair of decimal degrees latitude and longitude.
	/// </summary>
	internal class LatLon
	{
		private double _latitude;
		private double _longitude;

		public LatLon(string latlon)
		{
			// Expects "lat,lon" with the comma as separator; fewer than two parts throws
			// IndexOutOfRangeException, and extra parts after the second are ignored.
			string[] pos = latlon.Split(char.Parse(","));
			// Parsing uses the current culture, so a culture with a comma decimal separator would
			// split "47,5,8,2" wrongly; "47.5,8.2" gives 47.5 and 8.2.
			this.Latitude = Convert.ToDouble(pos[0]);
			this.Longitude = Convert.ToDouble(pos[1]);
		}
		public double Latitude
		{
			get
			{
				return _latitude;
			}
			set
			{
				_latitude = value;
			}
		}

		public double Longitude
		{
			get
			{
				return _longitude;
			}
			set
			{
				_longitude = value;
			}
		}
	}

	/// <summary>
	/// Event time range for a map search, with an option value whose meaning is set by the caller.
	/// </summary>
	internal class MapTime
	{
		private int _timeoption;
		private System.DateTime _startdate;
		private System.DateTime _enddate;

		public MapTime(int option, string start, string end)
		{
			this.TimeOption = option;
			// Null or empty dates are skipped, leaving the field at DateTime.MinValue, so callers
			// cannot tell an open range from an explicit minimum date.
			if (start != "" && start != null)
			{
				// Unparseable text throws FormatException from the constructor.
				this.StartDate = Convert.ToDateTime(start);
			}
			if (end != "" && end != null)
			{
				this.EndDate = Convert.ToDateTime(end);
			}
		}

		public int TimeOption
		{
			get
			{
				return _timeoption;
			}
			set
			{
				_timeoption = value;
			}
		}

		public System.DateTime StartDate
		{
			get
			{
				return _startdate;
			}
			set
			{
				_startdate = value;
			}
		}

		public System.DateTime EndDate
		{
			get
			{
				return _enddate;
			}
			set
			{
				_enddate = value;
			}
		}
	}
}
