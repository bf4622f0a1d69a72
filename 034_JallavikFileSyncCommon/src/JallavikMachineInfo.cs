/*
 * Finds this machine's identification string in a database through Enterprise Library's data
 * access block. GetServerData creates the named database from configuration and calls the stored
 * procedure get_server_rec with the host name. It stores the first column of the first row in
 * Identification, which can also be set directly and is the empty string until then.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Data.Common;
using System.Data;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class JallavikMachineInfo : IJallavikMachineInfo
    {
        #region Constructor
        
        /// <summary>
        /// Constructor
        /// </summary>
        public JallavikMachineInfo()
        {
            this._id = "";
        }

        #endregion

        #region Implementation

        /// <summary>
        /// Sets id
        /// </summary>
        /// <param name="databaseName"></param>
        public void GetServerData(string databaseName)
        {
            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database _db = factory.Create(databaseName);
            // When the connection string without credentials is exactly "cmsconn;", both the
            // lookup and the log line are skipped, and the id keeps its value.
            if (_db.ConnectionStringWithoutCredentials != "cmsconn;")
            {
                DbCommand dbCommand = _db.GetStoredProcCommand("get_server_rec");
                _db.AddInParameter(dbCommand, "inMachineName", DbType.String, ServiceConfiguration.GetHostName());

                using (IDataReader reader = _db.ExecuteReader(dbCommand))
                {
                    // With no rows the id keeps its value, but the log line below still reports
                    // it.
                    if (reader.Read())
                    {
                        try
                        {
                            // GetString throws if the column is NULL or not a string. The catch
                            // rethrows it unchanged, and finally closes the reader before the
                            // using block disposes it.
                            _id = reader.GetString(0);
                        }
                        catch
						{
							throw;
						}
					    finally 
					    {
						    reader.Close();
					    }
				    }
			    }
			    DebugWriter.WriteLine(string.Format("Retrieved id '{0}' for machine name '{1}' from the database.", this._id, ServiceConfiguration.GetHostName()), DebugLevel.INFO_MEDIUM);
            }            
        }

        #endregion

        #region Properties

        /// <summary>
        /// id
        /// </summary>
        public string Identification
        {            
            get
            {
                return this._id;
            }
            set
            {
                this._id = value;
            }
        }

        #endregion

        #region Attributes

        private string _id;

        #endregion
    }
}
