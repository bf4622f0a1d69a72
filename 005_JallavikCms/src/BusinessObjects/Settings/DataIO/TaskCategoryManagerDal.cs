/*
 * Loads task categories for a criteria query from cms_TaskCategoryListView and maps each row to a
 * TaskCategoryData holding only the id, title and active flag. GetList has the criteria build the
 * command from the property-to-column map and reads the rows. It then takes the total match count
 * from the first column of a second result set and stores it in criteria.PagingInfo.TotalRecords.
 * The caller therefore gets the rows as the return value and the total through the criteria it
 * passed.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.BusinessObjects.Settings.DataIO
{
    internal class TaskCategoryManagerDal : BaseBusinessDal
    {
        private TaskCategoryManagerDal()
            : base(null)
        {
        }
        public TaskCategoryManagerDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Returns a list of TaskCategoryData objects.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<TaskCategoryData> GetList(TaskCategoryCriteria criteria)
        {
            List<TaskCategoryData> dataList = new List<TaskCategoryData>();
            var columnMap = this.GetColumnMap();
            try
            {
                using (SqlConnection con = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand com = con.CreateCommand())
                    {
                        // The source named here is the list view. The criteria writes the command
                        // before the connection is opened.
                        criteria.PopulateCommand(com, columnMap, "cms_TaskCategoryListView");
                        con.Open();
                        using (var reader = com.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                dataList.Add(this.GetTaskDataFromReader(reader));
                            }
                            // If the command returns no second result set, Read yields false and
                            // GetInt32 throws, and the rows already read are lost.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // Rethrows unchanged, keeping the original stack trace.
                throw;
            }

            return dataList;
        }

        /// <summary>
        /// Builds a TaskCategoryData object out of a datarow.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private TaskCategoryData GetTaskDataFromReader(IDataReader reader)
        {
            TaskCategoryData data = new TaskCategoryData();

            // The three columns read here are the same three keyed in GetColumnMap, and each must
            // be present in the result set or the indexer throws.
            data.Id = EkFunctions.ReadDbLong(reader["task_type_id"]);
            data.Title = EkFunctions.ReadDbString(reader["task_type_title"]);
            data.IsActive = EkFunctions.ReadDbBool(reader["active"]);
            return data;
        }

        /// <summary>
        /// Maps legacy enums to database column names. 
        /// </summary>
        /// <returns></returns>
        private Dictionary<TaskCategoryProperty, string> GetColumnMap()
        {
            Dictionary<TaskCategoryProperty, string> dictionary
                = new Dictionary<TaskCategoryProperty, string>()
                {
                    {TaskCategoryProperty.Id, "task_type_id"},
                    {TaskCategoryProperty.Title, "task_type_title"},
                    {TaskCategoryProperty.IsActive, "active"},
                };

            return dictionary;
        }
    }
}
