/*
 * Maps three marketing entities (campaigns, campaign types and personas) to database storage for a
 * generic data-access layer. Each class names the stored procedures for create, update and delete.
 * Reads come straight from a table or view, using CommandType.TableDirect with the object name as
 * the command text. Each class turns a row into a data object, builds input parameters for writes,
 * and maps each property enum value to its column name. Every Override flag returns false in all
 * three classes.
 */
#region Using Directives

using Jallavik.Cms.DataIO;
using System;
using System.Collections.Generic;
using System.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Search;

#endregion

namespace Jallavik.Cms.Marketing.DataIO
{

    #region Campaign
    /// <summary>
    /// Campaign rows come from the vw_MKT_CAMPAIGNS view, which supplies TypeName next to TypeId;
    /// TypeName is read back but is not among the write parameters.
    /// </summary>
    public class CampaignDAL : ICMSDataObjectDAL<CampaignData, CampaignProperty> {
        public string PROCCreate { get { return "mkt_Campaign_Create"; } }
        public string PROCUpdate { get { return "mkt_Campaign_Update"; } }
        public string PROCDelete { get { return "mkt_Campaign_Delete"; } }
        public System.Data.CommandType GetCommandType { get { return System.Data.CommandType.TableDirect; } }
        public string GetCommandText { get { return "vw_MKT_CAMPAIGNS"; } }
        
        public bool AddOverride { get { return false; } }
        public bool UpdateOverride { get { return false; } }
        public bool DeleteOverride { get { return false; } }
        public bool GetOverride { get { return false; } }
        public bool GetListOverride { get { return false; } }

        /// <summary>
        /// Column names read here match those in GetColumnMap. CostModel is read as text and parsed
        /// by name or number into CampaignCostModel; Enum.Parse throws ArgumentException on empty
        /// or unknown text.
        /// </summary>
        public CampaignData GetFromReader(System.Data.IDataReader reader) {
            return new CampaignData {
								Id = EkFunctions.ReadDbLong(reader["id"]),
								Name = EkFunctions.ReadDbString(reader["Name"]),
								Code = EkFunctions.ReadDbString(reader["Code"]),
								StartDate = EkFunctions.ReadDbDate(reader["StartDate"]),
								EndDate = EkFunctions.ReadDbDate(reader["EndDate"]),
								TypeId = EkFunctions.ReadDbLong(reader["TypeId"]),
								TypeName = EkFunctions.ReadDbString(reader["TypeName"]),
								ProgramId = EkFunctions.ReadDbLong(reader["ProgramId"]),
								AudienceSize = EkFunctions.ReadDbWholeNumber(reader["AudienceSize"]),
								Cost = EkFunctions.ReadDbDecimal(reader["Cost"]),
								CostModel = (CampaignCostModel)Enum.Parse(typeof(CampaignCostModel), EkFunctions.ReadDbString(reader["CostModel"])),
            };
        }
        /// <summary>
        /// Builds write parameters in a fixed order, and Id is not among them. Name is declared
        /// with size 50 and Code with size 250.
        /// </summary>
        public List<GenericDALParameter> Parameters(CampaignData item) {
            List<GenericDALParameter> parms = new List<GenericDALParameter>();
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "Name", item.Name, DbType.String, 50));
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "Code", item.Code, DbType.String, 250));
            // An unset StartDate (DateTime.MinValue) is left out entirely, so the procedure
            // receives no StartDate parameter. Comparing .Date means any time on that first day
            // also counts as unset.
            if (item.StartDate.Date != DateTime.MinValue.Date) {
                parms.Add(new GenericDALParameter(ParameterDirection.Input, "StartDate", item.StartDate, DbType.DateTime, 50));
            }
            // EndDate is skipped for both sentinels: an EndDate of DateTime.MinValue or
            // DateTime.MaxValue adds no EndDate parameter.
            if (item.EndDate.Date != DateTime.MinValue.Date && item.EndDate.Date != DateTime.MaxValue.Date) {
                parms.Add(new GenericDALParameter(ParameterDirection.Input, "EndDate", item.EndDate, DbType.DateTime, 50));
            }
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "TypeId", item.TypeId, DbType.Int64, 8));
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "ProgramId", item.ProgramId, DbType.Int64, 8));
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "AudienceSize", item.AudienceSize, DbType.Int32, 4));
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "Cost", item.Cost, DbType.Currency, 8));
            // CostModel is sent as its enum value with DbType.Int32, and Cost is sent as Currency.
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "CostModel", item.CostModel, DbType.Int32, 4));
            
            return parms;
        }
        /// <summary>
        /// Keys are the property enum values and values are the column names used in GetFromReader.
        /// Dictionary.Add throws on a duplicate key, so each property can appear only once.
        /// </summary>
        public Dictionary<CampaignProperty, string> GetColumnMap() {
            Dictionary<CampaignProperty, string> map = new Dictionary<CampaignProperty, string>();
			map.Add(CampaignProperty.Id, "id");
			map.Add(CampaignProperty.Name, "Name");
			map.Add(CampaignProperty.Code, "Code");
			map.Add(CampaignProperty.StartDate, "StartDate");
			map.Add(CampaignProperty.EndDate, "EndDate");
			map.Add(CampaignProperty.TypeId, "TypeId");
			map.Add(CampaignProperty.TypeName, "TypeName");
			map.Add(CampaignProperty.ProgramId, "ProgramId");
			map.Add(CampaignProperty.AudienceSize, "AudienceSize");
			map.Add(CampaignProperty.Cost, "Cost");
			map.Add(CampaignProperty.CostModel, "CostModel");
			
            return map;
        }
    }
    #endregion

    #region Campaign Type

    /// <summary>
    /// Campaign types are read directly from the MKT_CAMPAIGN_TYPES table, and Name is the only
    /// value written.
    /// </summary>
    public class CampaignTypeDAL : ICMSDataObjectDAL<CampaignTypeData, CampaignTypeProperty> {
        public string PROCCreate { get { return "mkt_CampaignType_Create"; } }
        public string PROCUpdate { get { return "mkt_CampaignType_Update"; } }
        public string PROCDelete { get { return "mkt_CampaignType_Delete"; } }
        public System.Data.CommandType GetCommandType { get { return System.Data.CommandType.TableDirect; } }
        public string GetCommandText { get { return "MKT_CAMPAIGN_TYPES"; } }
        
        public bool AddOverride { get { return false; } }
        public bool UpdateOverride { get { return false; } }
        public bool DeleteOverride { get { return false; } }
        public bool GetOverride { get { return false; } }
        public bool GetListOverride { get { return false; } }

        /// <summary>
        /// Name goes through the CampaignTypeData constructor, and Id is then set by the object
        /// initializer.
        /// </summary>
        public CampaignTypeData GetFromReader(System.Data.IDataReader reader) {
            return new CampaignTypeData(EkFunctions.ReadDbString(reader["Name"])) {
								Id = EkFunctions.ReadDbLong(reader["id"]),
            };
        }
        public List<GenericDALParameter> Parameters(CampaignTypeData item) {
            List<GenericDALParameter> parms = new List<GenericDALParameter>();
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "Name", item.Name, DbType.String, 50));
            return parms;
        }
        public Dictionary<CampaignTypeProperty, string> GetColumnMap() {
            Dictionary<CampaignTypeProperty, string> map = new Dictionary<CampaignTypeProperty, string>();
			map.Add(CampaignTypeProperty.Id, "id");
			map.Add(CampaignTypeProperty.Name, "Name");
			
            return map;
        }
    }
    #endregion

    #region Persona

    /// <summary>
    /// Personas are read from the vw_MKT_Personas view; ParentId is read and written as an Int64
    /// next to Name.
    /// </summary>
    public class PersonaDAL : ICMSDataObjectDAL<PersonaData, PersonaProperty> {
        public string PROCCreate { get { return "mkt_Persona_Create"; } }
        public string PROCUpdate { get { return "mkt_Persona_Update"; } }
        public string PROCDelete { get { return "mkt_Persona_Delete"; } }
        public System.Data.CommandType GetCommandType { get { return System.Data.CommandType.TableDirect; } }
        public string GetCommandText { get { return "vw_MKT_Personas"; } }

        public bool AddOverride { get { return false; } }
        public bool UpdateOverride { get { return false; } }
        public bool DeleteOverride { get { return false; } }
        public bool GetOverride { get { return false; } }
        public bool GetListOverride { get { return false; } }

        public PersonaData GetFromReader(System.Data.IDataReader reader) {
            return new PersonaData {
								Id = EkFunctions.ReadDbLong(reader["id"]),
								Name = EkFunctions.ReadDbString(reader["Name"]),
								ParentId = EkFunctions.ReadDbLong(reader["ParentId"]),
            };
        }
        /// <summary>
        /// Only Name and ParentId are sent; Id is not.
        /// </summary>
        public List<GenericDALParameter> Parameters(PersonaData item) {
            List<GenericDALParameter> parms = new List<GenericDALParameter>();
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "Name", item.Name, DbType.String, 50));
            parms.Add(new GenericDALParameter(ParameterDirection.Input, "ParentId", item.ParentId, DbType.Int64, 8));
            return parms;
        }

        /// <summary>
        /// Each property appears once; a duplicate key would make Dictionary.Add throw.
        /// </summary>
        public Dictionary<PersonaProperty, string> GetColumnMap() {
            Dictionary<PersonaProperty, string> map = new Dictionary<PersonaProperty, string>();
			map.Add(PersonaProperty.Id, "id");
			map.Add(PersonaProperty.Name, "Name");
			map.Add(PersonaProperty.ParentId, "ParentId");
			
            return map;
        }
    }
    #endregion
}
