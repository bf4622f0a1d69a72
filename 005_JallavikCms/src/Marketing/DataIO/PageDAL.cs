/*
 * Supplies the table, procedure names, row mapping and parameters that a generic CMS data-access
 * layer needs to store and read marketing pages, by implementing ICMSDataObjectDAL for PageData
 * and PageProperty. GetFromReader turns a row of mkt_Pages into a PageData, Parameters turns a
 * PageData into input parameters, and GetColumnMap links each PageProperty to its column. The
 * column names used in GetFromReader, Parameters and GetColumnMap are the same, so a renamed
 * column has to be changed in all three. Every override flag returns false.
 */
#region Libraries

using System;
using System.Collections.Generic;
using System.Data;

using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
#endregion Libraries

namespace Jallavik.Cms.Marketing.DataIO
{
    public class PageDAL : ICMSDataObjectDAL<PageData, PageProperty>
    {

        #region Implementation of ICMSDataObjectDAL<PageData,PageProperty>

        /// <summary>
        /// The create, update and delete procedure names are returned as fixed strings, so they
        /// must match the procedures deployed in the database.
        /// </summary>
        public string PROCCreate
        {
            get { return ("mkt_Pages_Create"); }
        }

        public string PROCUpdate
        {
            get { return ("mkt_Pages_Update"); }
        }

        public string PROCDelete
        {
            get { return ("mkt_Pages_Delete"); }
        }

        /// <summary>
        /// With TableDirect, the command text is the table name mkt_Pages and not a procedure or
        /// query.
        /// </summary>
        public CommandType GetCommandType
        {
            get { return (CommandType.TableDirect); }
        }

        public string GetCommandText
        {
            get { return ("mkt_Pages"); }
        }

        /// <summary>
        /// All five override flags return false, so this class declares no custom add, update,
        /// delete, get or list behaviour.
        /// </summary>
        public bool AddOverride
        {
            get { return (false); }
        }

        public bool UpdateOverride
        {
            get { return (false); }
        }

        public bool DeleteOverride
        {
            get { return (false); }
        }

        public bool GetOverride
        {
            get { return (false); }
        }

        public bool GetListOverride
        {
            get { return (false); }
        }

        /// <summary>
        /// Builds one PageData from the current reader row, so the caller must already have
        /// advanced the reader. TypeID is read as a whole number and cast straight to PageType, so
        /// a database value with no matching enum member still casts without error.
        /// </summary>
        public PageData GetFromReader(IDataReader reader)
        {
            return (new PageData()
                        {
                            Id = EkFunctions.ReadDbLong(reader["ID"]),
                            Enabled = EkFunctions.ReadDbBool(reader["Enabled"], 0, false),
                            Name = EkFunctions.ReadDbString(reader["Name"]),
                            Path = EkFunctions.ReadDbString(reader["Path"]),
                            StartDate = EkFunctions.ReadDbDate(reader["StartDate"]),
                            EndDate = EkFunctions.ReadDbDate(reader["EndDate"]),
                            Type = (PageType) EkFunctions.ReadDbWholeNumber(reader["TypeID"])
                        });
        }


        /// <summary>
        /// Builds only input parameters. Id is not included, so the procedures cannot receive the
        /// page id from this list.
        /// </summary>
        public List<GenericDALParameter> Parameters(PageData item)
        {
            List<GenericDALParameter> parameters = new List<GenericDALParameter>();

            parameters.Add(new GenericDALParameter(ParameterDirection.Input, "Enabled", item.Enabled, DbType.Boolean, 1));
            parameters.Add(new GenericDALParameter(ParameterDirection.Input, "Name", item.Name, DbType.String, 50));
            parameters.Add(new GenericDALParameter(ParameterDirection.Input, "Path", item.Path, DbType.String, 50));
            // DateTime.MinValue and MaxValue mean "no date" here and leave the parameter out
            // entirely. For example, a page with StartDate = DateTime.MinValue and EndDate =
            // 2030-01-01 sends only EndDate, and StartDate is left to the procedure.
            if (item.StartDate != DateTime.MinValue && item.StartDate != DateTime.MaxValue)
            {
                parameters.Add(new GenericDALParameter(ParameterDirection.Input, "StartDate", item.StartDate, DbType.DateTime, 8));
            }
            if (item.EndDate != DateTime.MinValue && item.EndDate != DateTime.MaxValue)
            {
                parameters.Add(new GenericDALParameter(ParameterDirection.Input, "EndDate", item.EndDate, DbType.DateTime, 8));
            }
            // The PageType enum value is passed as a 32-bit integer for TypeID, the same column
            // that GetFromReader casts back to PageType.
            parameters.Add(new GenericDALParameter(ParameterDirection.Input, "TypeID", item.Type, DbType.Int32, 4));


            return parameters;
        }

        /// <summary>
        /// A new dictionary is built on every call, so callers can change the map they get without
        /// affecting later calls.
        /// </summary>
        public Dictionary<PageProperty, string> GetColumnMap()
        {
            return new Dictionary<PageProperty, string>
                       {
                           {PageProperty.Id, "ID"},
                           {PageProperty.Enabled, "Enabled"},
                           {PageProperty.Name, "Name"},
                           {PageProperty.Path, "Path"},
                           {PageProperty.StartDate, "StartDate"},
                           {PageProperty.EndDate, "EndDate"},
                           {PageProperty.Type, "TypeID"}
                       };
        }
        #endregion
    }
}
