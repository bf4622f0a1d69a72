/*
 * Reads a page of content collection records from the database and turns each row into a
 * ContentCollectionData object. GetList builds a map from collection properties to view column
 * names and passes it, with the view name cms_CollectionListView, to criteria.PopulateCommand,
 * which fills in the command. It then reads the matching rows from the first result set and a
 * total count from the second. GetTaskDataFromReader reads the same column names that the map
 * lists, so a renamed view column must be changed in both places.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data.SqlTypes;

using Jallavik.Cms.Common;
using Jallavik.Cms.Organization;

namespace Jallavik.Cms.BusinessObjects.Organization.DataIO
{
	/// <summary>
	/// Handles data access associated with Organization management
	/// </summary>
	internal class CollectionManagerDal : Jallavik.Cms.DataIO.BaseBusinessDal
	{

		#region Constructor
		/// <summary>
		/// Private, so callers must supply request information through the public constructor.
		/// </summary>
		private CollectionManagerDal() : base(null) { }
		public CollectionManagerDal(EkRequestInformation requestInformation) : base(requestInformation) { }
		#endregion Constructor
		#region Reading Organizational Data

		public List<ContentCollectionData> GetList(Criteria<ContentCollectionProperty> criteria)
		{
			List<ContentCollectionData> _ContentCollections = new List<ContentCollectionData>();
			Dictionary<ContentCollectionProperty, string> _columnMap = GetColumnMap();
			try
			{
				using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
				{
					using (SqlCommand command = connection.CreateCommand())
					{
						// The criteria must fill in the command before the connection is opened
						// and the command executed.
						criteria.PopulateCommand(command, _columnMap, "cms_CollectionListView");

						connection.Open();

						// CloseConnection closes the connection when the reader is disposed, ahead
						// of the outer using block.
						using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
						{

							while (reader.Read())
							{
								_ContentCollections.Add(GetTaskDataFromReader(reader));
							}

							// The command is expected to return two result sets: the collection
							// rows, then one row whose first column holds the total number of
							// matches.
							reader.NextResult();

							reader.Read();

							// The total is written back onto the caller's criteria, so the caller
							// reads it from the object it passed in.
							criteria.PagingInfo.TotalRecords = reader.GetInt32(0);

						}
					}

				}
			}
			catch
			{
				throw;
			}

			return _ContentCollections;

		}

		private ContentCollectionData GetTaskDataFromReader(DbDataReader reader)
		{
			// Recursive is true for any nonzero value, while Published, DynamicReplicationMethod
			// and IsApprovalRequired are true only for exactly 1. A stored 2 therefore gives
			// Recursive true but Published false.
			ContentCollectionData _ContentCollectionData = new ContentCollectionData()
			{
				Id = EkFunctions.ReadDbLong(reader["nav_id"]),
				Title = EkFunctions.ReadDbString(reader["nav_name"]),
				Template = EkFunctions.ReadDbString(reader["nav_template"]),
				Description = EkFunctions.ReadDbString(reader["nav_description"]),
				FolderId = EkFunctions.ReadDbLong(reader["folder_id"]),
				Recursive = (EkFunctions.ReadDbWholeNumber(reader["recursive"])==0)?false:true,
				UserId=EkFunctions.ReadDbLong(reader["user_id"]),
				DateCreated= EkFunctions.ReadDbDate(reader["date_created"]),
				LastEditDate= EkFunctions.ReadDbDate(reader["last_edit_date"]),
				EditorFName= EkFunctions.ReadDbString(reader["last_edit_fname"]),
				EditorLName= EkFunctions.ReadDbString(reader["last_edit_lname"]),
				Status= EkFunctions.ReadDbString(reader["status"]),
				Published= (EkFunctions.ReadDbWholeNumber(reader["published"])==1)?true:false,
				DynamicReplicationMethod= (EkFunctions.ReadDbWholeNumber(reader["dynamic_replication_method"])==1)?true:false,
				IsApprovalRequired = (EkFunctions.ReadDbWholeNumber(reader["approval_method"]) == 1) ? true : false,
				 
			};
			return _ContentCollectionData;
		}

		private Dictionary<ContentCollectionProperty, string> GetColumnMap()
		{
			// A new dictionary is built on each call.
			return new Dictionary<ContentCollectionProperty, string>
            {
                { ContentCollectionProperty.Id, "nav_id" }, 
				{ ContentCollectionProperty.Title, "nav_name" }, 
                { ContentCollectionProperty.Template, "nav_template" }, 
                { ContentCollectionProperty.Description, "nav_description" }, 
				{ ContentCollectionProperty.FolderId, "folder_id" }, 
				{ ContentCollectionProperty.UserId, "user_id" }, 
				{ ContentCollectionProperty.DateCreated, "date_created" }, 
				{ ContentCollectionProperty.LastEditDate, "last_edit_date" }, 
				{ ContentCollectionProperty.Status, "status" }, 
				{ ContentCollectionProperty.Published, "published" }, 
				{ ContentCollectionProperty.IsApprovalRequired, "approval_method" }, 
				{ ContentCollectionProperty.Recursive, "recursive" }, 
				{ ContentCollectionProperty.EditorFName, "last_edit_fname" }, 
				{ ContentCollectionProperty.EditorLName, "last_edit_lname" }, 
				{ ContentCollectionProperty.DynamicReplicationMethod, "dynamic_replication_method" }
            };
		}

		#endregion Reading Organizational Data
	}

}
