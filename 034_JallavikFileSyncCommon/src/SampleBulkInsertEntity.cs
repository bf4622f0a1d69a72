/*
 * A DataTable named udt_SampleBulkInsertEntity with two Guid columns, Column1 and SampleBulkId,
 * that collects rows to pass as a structured table parameter. AddRow maps one BusinessLogicEntity
 * to a row, putting SampleId into Column1, and AddRows does the same for each entity in a list.
 * Both refuse entities whose SampleBulkId is null.
 */
#region USINGS

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Serialization;

#endregion

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class SampleBulkInsertEntity : DataTable
    {
        #region ATTRIBUTES


      /// <summary>
      /// The base constructor gives the table its name, and the schema is built at once so rows can
      /// be added right after construction.
      /// </summary>
      public SampleBulkInsertEntity()
           : base("udt_SampleBulkInsertEntity")
        {
            this.InitializeBulkInsertTableSchema();
        }

            private bool _initialized = false;
            public void InitializeBulkInsertTableSchema()
            {
                try
                {
                    // Returning early when columns already exist makes repeated calls harmless,
                    // and a table that already has columns keeps them.
                    if (this.Columns.Count > 0)
                    { return; }

                    this.Columns.Add(new DataColumn(ColumnNames.NonNullable.Column1, typeof(System.Guid)));
                    this.Columns.Add(new DataColumn(ColumnNames.NonNullable.SampleBulkId, typeof(System.Guid)));
                }
                finally
                {
                    // The flag is set in finally, so it becomes true even when adding a column
                    // throws.
                    _initialized = true;
                }
            }

          public class ColumnNames
              {
              public class NonNullable
                  {
                    public const string Column1 = "Column1";public const string SampleBulkId = "SampleBulkId";
                    }

              public class Nullable
                  {
                    public const string Column1 = "Column1";}
              }

      //Used if the caller would prefer to add multiple rows
        public List<bool> AddRows(List<BusinessLogicEntity> entities)
        {
           // The result list lines up with the input, so entry i tells whether entities[i] was
           // added. Example: a valid entity followed by one with a null SampleBulkId gives [true,
           // false]; null or empty input gives an empty list.
           if (_initialized == false) { this.InitializeBulkInsertTableSchema(); }

            if (entities == null || entities.Count < 1)
             { return new List<bool>(); }
            else
                {
                    List<bool> retVal = new List<bool>();
                    for (int i = 0; i < entities.Count; i++)
                        {
                            retVal.Add(this.AddRow(entities[i]));
                        }
                    return retVal;
                }
        }

        /// <summary>
        /// Returns false and writes a debug message when SampleBulkId is null, so such entities are
        /// never added.
        /// </summary>
        private bool ValidateRow(BusinessLogicEntity entity) {
        int countRows = this.Rows.Cast<DataRow>().Where(p=>p["SampleBulkId"] !=null 
                                                           && p["SampleBulkId"] != System.DBNull.Value 
                                                           && Guid.Parse(p["SampleBulkId"].ToString()) == entity.SampleBulkId).Count();
          if (!entity.SampleBulkId.HasValue)
              {
               DebugWriter.WriteLine("database", 
                                              "Entity excluded from BATCH INSERT as SampleBulkId is NULL for a row in the Insert Batch Operation");
               return false;
            }
          return true;
        }
        public bool AddRow(BusinessLogicEntity entity) 
            {
                if (_initialized == false) { this.InitializeBulkInsertTableSchema(); }
                if (entity == null) { return false; }
                
                if (!ValidateRow(entity))
                  { return false; }
                
                if (!entity.SampleBulkId.HasValue)
                   {
                     entity.SampleBulkId = Guid.NewGuid();
                   }
                
                DataRow newRow = this.NewRow();
                // Column1 receives the entity's SampleId.
                newRow[ColumnNames.NonNullable.Column1] = DBValueParser.ParseDataSetGuidValue(entity.SampleId);
                newRow[ColumnNames.NonNullable.SampleBulkId] = DBValueParser.ParseDataSetGuidValue(entity.SampleBulkId);
                
               this.Rows.Add(newRow);
               return true;
            }
        #endregion
      }

            public class BusinessLogicEntity
                {
                [DataMember]
                public System.Guid? SampleId { get; set; }
                [DataMember]
                public System.Guid? SampleBulkId { get; set; }
                }
    
    }
