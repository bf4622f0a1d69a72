namespace Jallavik.Cms.Marketing
{
	using System;

	/// <summary>
	/// Defines the attributes of an Email object.
	/// </summary>
    [Serializable]    
    public class QueueData
	{
		/// <summary>
		/// data field for the queueid property.
		/// </summary>		
		public long QueueId { get; set; }

		/// <summary>
		/// data field for the contentid property.
		/// </summary>		
		public long ContentId { get; set; }

		/// <summary>
		/// data field for the content language property.
		/// </summary>
		public int ContentLanguage { get; set; }

		/// <summary>
		/// data field for the queuestatus property.
		/// </summary>
		public int QueueStatus { get; set; }

		
		/// <summary>
		/// data field for the startdate property.
		/// </summary>
		public DateTime StartDate { get; set; }

		/// <summary>
		/// data field for the finishdate property.
		/// </summary>
		public DateTime FinishDate { get; set; }

		/// <summary>
		/// data field for the properties property.
		/// </summary>
		public string Properties { get; set; }
    }
}
