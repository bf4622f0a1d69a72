using Jallavik.Cms.BusinessObjects.Organization.DataIO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Organization;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;


namespace Jallavik.Cms.BusinessObjects.Organization
{
	/// <summary>
	/// Manages organization collection objects
	/// </summary>
	public class CollectionManager : Jallavik.Cms.CmsBusinessObject, Jallavik.Cms.Organization.ICollectionManager
	{
		#region locals

		private CollectionManagerDal _collectionManagerDal;

		// used for IoC
		public CollectionManager()
		{
		}

		public CollectionManager(Jallavik.Cms.Common.EkRequestInformation requestInformation)
			: base(requestInformation)
		{
		}

		private CollectionManagerDal CollectionManagerDal
		{
			get
			{
				// The DAL is created on first use and then cached for the life of this manager. A
				// RequestInformation set after that point is not picked up.
				if (_collectionManagerDal == null)
				{
					// The parameterless constructor leaves RequestInformation unset, so this check
					// is what reports a manager that was never given one.
					if (RequestInformation == null)
					{
						throw new Jallavik.Cms.Common.InvalidObjectException("RequestInformation property must be set before using class.");
					}
					_collectionManagerDal = new CollectionManagerDal(RequestInformation);
				}
				return _collectionManagerDal;
			}
		}

		#endregion locals

		#region CRUD

		/// <summary>
		/// Adds a collection.
		/// </summary>
		/// <param name="contentCollectionData">The data object to add to the database.</param>
		/// <returns>The data object passed in.</returns>
		public ContentCollectionData Add(ContentCollectionData contentCollectionData)
		{
			// The end-of-method log entry sits in the finally block, so it is written even when
			// the call throws.
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				// Validation runs before anything is written, so an invalid object never reaches
				// the database.
				this.ValidateDataObject(contentCollectionData);

				// save to the database
				var content = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
				content.AddEcmCollectionItem(contentCollectionData);

				// The same instance that was passed in is returned, including any changes
				// AddEcmCollectionItem made to it.
				return contentCollectionData;
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		/// <summary>
		/// Updates a collection.
		/// </summary>
		/// <param name="contentCollectionData">the data object to update</param>
		/// <returns>The data object updated.</returns>
		public ContentCollectionData Update(ContentCollectionData contentCollectionData)
		{
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				this.ValidateDataObject(contentCollectionData);

				//update in the database
				var content = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
				content.UpdateEcmCollectionInfo(contentCollectionData);

				return contentCollectionData;
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		/// <summary>
		/// Deletes a collection.
		/// </summary>
		/// <param name="id">the unique ID of the collection.</param>
		public void Delete(long id)
		{
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				//delete from the DB
				var content = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
				// No validation or existence check happens here, and whatever DeleteCollectionItem
				// throws passes straight to the caller.
				content.DeleteCollectionItem(id);
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		/// <summary>
		/// Add a Content to a collection
		/// </summary>
		/// <param name="collectionId">ID of the Collection to add</param>
		/// <param name="contentId">ID of the Content to add</param>
		public void AddContent(long collectionId, long contentId)
		{
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				var content = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
				// The item is added under the request's ContentLanguage. The same content in
				// another language is not touched.
				content.AddItemToEcmCollection(collectionId, contentId, this.RequestInformation.ContentLanguage);
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		/// <summary>
		/// Delete a Content in a collection
		/// </summary>
		/// <param name="collectionId">ID of the Collection</param>
		/// <param name="contentId">ID of the Content to delete</param>
		public void DeleteContent(long collectionId, long contentId)
		{
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				var content = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
				// Removal is scoped to the request's ContentLanguage, just as AddContent is.
				content.DeleteItemFromEcmCollection(collectionId, contentId, this.RequestInformation.ContentLanguage);
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		/// <summary>
		/// Update order of item in the collection
		/// </summary>
		/// <param name="collectionId">ID of the collection to update</param>
		/// <param name="contentIdlist">list of item id that sort in order</param>
		public void UpdateItemOrder(long collectionId, IEnumerable<long> contentIdlist)
		{
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				var content = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
				var itemListBuilder = new System.Text.StringBuilder();
				// Every item is paired with the request's ContentLanguage, so the whole order is
				// saved for one language only. An empty list still calls
				// UpdateEcmCollectionItemOrder, passing an empty string.
				contentIdlist.ToList().ForEach(i =>
				{
					itemListBuilder.Append(string.Format(",{0}|{1}", i, this.RequestInformation.ContentLanguage));
				});

				// trim leading comma.
				if (itemListBuilder.Length > 0)
				{
					// Each item was written with a leading comma, so only the first character
					// goes. With ids 12 and 40 and a content language of 1033, the string becomes
					// "12|1033,40|1033".
					itemListBuilder = itemListBuilder.Remove(0, 1);
				}

				content.UpdateEcmCollectionItemOrder(collectionId, itemListBuilder.ToString());
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		/// <summary>
		/// Gets a collection by ID.
		/// </summary>
		/// <param name="id">unique ID to use to search for the collection.</param>
		/// <returns>A collection data object.</returns>
		public ContentCollectionData GetItem(long id)
		{
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				CollectionCriteria criteria = new CollectionCriteria();
				criteria.AddFilter(ContentCollectionProperty.Id, CriteriaFilterOperator.EqualTo, id);
				List<ContentCollectionData> collectionDataList = this.GetList(criteria);
				// The filter is on Id equal to the given value, and only the first match is
				// returned. When nothing matches, the result is null rather than an exception.
				if (collectionDataList.Count > 0)
				{
					return collectionDataList[0];

				}
				else
				{
					return null;
				}
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		#endregion CRUD

		#region Getters

		/// <summary>
		/// Gets a list of Collections based upon a criteria
		/// </summary>
		/// <param name="criteria">Criteria upon which your results will be based on.</param>
		public List<ContentCollectionData> GetList(CollectionCriteria criteria)
		{
			Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
			try
			{
				return CollectionManagerDal.GetList(criteria);
			}
			finally
			{
				Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
			}
		}

		/// <summary>
		/// Gets a list of Collections based upon a criteria
		/// </summary>
		/// <param name="criteria">Criteria upon which your results will be based on.</param>
		List<ContentCollectionData> ICollectionManager.GetListRef(ref CollectionCriteria criteria)
		{
			// The ref parameter is not reassigned, so the caller's criteria reference stays the
			// same after the call.
			return this.GetList(criteria);
		}

		#endregion


	}
}
