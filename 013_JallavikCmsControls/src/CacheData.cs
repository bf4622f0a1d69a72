using System;
using System.Xml;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// A cache storage object.
	/// </summary>
	[Serializable()]
	public class CacheData
	{
		/// <summary>
		/// Raw data/content stored in the cache
		/// </summary>
		public object Data { get; set; }

		/// <summary>
		/// Is this object a private object. Do not show in the 
		/// list of available object
		/// </summary>
		public bool Private { get; set; }

		/// <summary>
		/// Unprocessed text
		/// </summary>
		public string Text { get; set; }

		/// <summary>
		/// Document/XML data.
		/// </summary>
		public XmlDocument Document { get; set; }

		/// <summary>
		/// Processed text or view content.
		/// </summary>
		public object ViewData { get; set; }

		/// <summary>
		/// Processed text or view content.
		/// </summary>
		public string DisplayText { get; set; }

		/// <summary>
		/// Last request to effect this data.
		/// </summary>
		public object Request { get; set; }

		/// <summary>
		/// Used to determine total number of records that match the criteria.
		/// </summary>
		public int RecordsAffected { get; set; }

		/// <summary>
		/// Return total number of pages based upon the pagesize provided.
		/// </summary>
		/// <param name="pageSize"></param>
		/// <returns></returns>
		public int TotalPages(int pageSize)
		{
			// Always at least 1, including when there are no records or pageSize is 0 or less.
			int totalPages = 1;
			if ((RecordsAffected > 0) && (pageSize > 0))
			{
				// Floor division and then one extra page for a remainder, e.g. 25 records at 10
				// per page gives 2, then 3.
				totalPages = (int)Math.Floor(Convert.ToDouble(this.RecordsAffected) / Convert.ToDouble(pageSize));
				if (RecordsAffected != (totalPages * pageSize))
				{
					// When there are fewer records than one page, floor gives 0 and one page is
					// added, so 1 is returned, e.g. 5 records at 10 per page.
					if (RecordsAffected > (totalPages * pageSize))
					{
						totalPages++;
					}
				}
			}
			return totalPages;
		}
	}
}
