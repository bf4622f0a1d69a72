/*
 * Runs create, update, delete and query calls against SQL Server stored procedures for any data
 * type T. It takes the procedure names, parameter lists, column map and row reader from a per-type
 * helper that a factory supplies. Each call opens its own connection and disposes it when done.
 * Add reads the new id back into the data object. GetList fills both the result list and the
 * caller's paging totals. Failures are logged and rethrown, except in GetList, which wraps them in
 * an ApplicationException.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Instrumentation;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms
{
    public class CMSGenericDAL<T, U> : EkDataAccess, IBaseCMSAPI<T, U> where T : ICmsDataObject
    {
        #region Init

        /// <summary>
        /// Cached per-type helper that knows the stored procedure names, the parameters for a data
        /// object, the column map and how to read a row.
        /// </summary>
        protected ICMSDataObjectDAL<T, U> _instance;

        public CMSGenericDAL(EkRequestInformation requestInformation)
            : base(requestInformation) { }

        public EkRequestInformation RequestInformation
        {
            get { return m_objRI; }
            set { m_objRI = value; }
        }

        protected ICMSDataObjectDAL<T, U> Instance
        {
            get
            {
                if (_instance == null)
                {
                    // Resolved once per DAL object from the current request information, then
                    // reused for every later call.
                    _instance = GenericDALFactory<T, U>.Get(RequestInformation);
                }
                return _instance;
            }
        }

        #endregion

        #region CMSGenericDAL<T, U> Members

        /// <summary>
        /// Inserts through the create procedure and writes the generated id back into data.Id, so
        /// the caller's object carries its database id afterwards.
        /// </summary>
        public virtual void Add(T data)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Instance.PROCCreate;
                        cmd.CommandType = CommandType.StoredProcedure;
                        // The id output parameter must be added first, because the id is read back
                        // from cmd.Parameters[0] once the procedure has run.
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("id", data.Id, DbType.Int64, sizeof(long)));
                        foreach (GenericDALParameter p in Instance.Parameters(data))
                        {
                            if (p.Direction == ParameterDirection.Input)
                            {
                                // A DateTime input left out here gets the stored procedure's
                                // declared default instead of a value. Any other type, or any
                                // other date, is always passed.
                                if ((p.Type != DbType.DateTime) || ((DateTime)p.Value != DateTime.MinValue)) // do not add MinValue for date because it will cause a SQL Server error
                                {
                                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter(p.Name, p.Value, p.Type, p.Size));
                                }
                            }
                            else if (p.Direction == ParameterDirection.Output)
                            {
                                cmd.Parameters.Add(SqlDbParameter.SqlOutParameter(p.Name, p.Value, p.Type, p.Size));
                            }
                        }
                        conn.Open();

                        cmd.ExecuteNonQuery();
                        // ReadDbLong converts the output value into a long. For example, if the
                        // procedure sets id to 42, data.Id becomes 42.
                        data.Id = EkFunctions.ReadDbLong(cmd.Parameters[0].Value);
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and then rethrown with "throw;", which keeps the
                // original stack trace.
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Unlike Add, id is sent as an input parameter here, and DateTime.MinValue inputs are not
        /// filtered out, so every input parameter is sent.
        /// </summary>
        public virtual void Update(T data)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Instance.PROCUpdate;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("id", data.Id, DbType.Int64, sizeof(long)));
                        foreach (GenericDALParameter p in Instance.Parameters(data))
                        {
                            if (p.Direction == ParameterDirection.Input)
                            {
                                cmd.Parameters.Add(SqlDbParameter.SqlInParameter(p.Name, p.Value, p.Type, p.Size));
                            }
                            else if (p.Direction == ParameterDirection.Output)
                            {
                                cmd.Parameters.Add(SqlDbParameter.SqlOutParameter(p.Name, p.Value, p.Type, p.Size));
                            }
                        }

                        conn.Open();

                        // The scalar result is discarded, and output parameter values are not
                        // copied back into data.
                        cmd.ExecuteScalar();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public virtual void Delete(long id)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Only the id is sent, so the delete procedure identifies the row from the
                        // id alone.
                        cmd.CommandText = Instance.PROCDelete;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Id", id, DbType.Int64, sizeof(long)));

                        conn.Open();

                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public virtual T GetItem(long id)
        {
            Criteria<U> criteria = new Criteria<U>();
            List<T> list = new List<T>();

            // default(U) stands for the property the id filter is built on. For example, when U is
            // an enum, this is its zero-valued member, and the criteria maps it to a column
            // through the column map.
            criteria.Filters.Add(new CriteriaFilter<U>(default(U), CriteriaFilterOperator.EqualTo, id));
            list = GetList(criteria);
            // When several rows match, only the first is returned. When none match, an
            // ApplicationException is thrown instead of returning null.
            if (list.Count > 0)
            {
                return list[0];
            }
            else
            {
                throw new ApplicationException(string.Format("Errors.NotFound", id));
            }
        }

        public List<T> GetList(Criteria<U> criteria)
        {
            List<T> list = new List<T>();
            var columns = Instance.GetColumnMap();

            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The criteria writes the command text, filters, sorting and paging into
                        // the command, using the column map and the helper's command-text
                        // function.
                        criteria.PopulateCommand(cmd, columns, Instance.GetCommandText);
                        conn.Open();

                        // CloseConnection makes the connection close as soon as the reader is
                        // disposed.
                        using (DbDataReader dataIO = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (dataIO.Read())
                            {
                                list.Add(Instance.GetFromReader(dataIO));
                            }

                            // Retrieve the paging info
                            dataIO.NextResult();
                            // The command must return a second result set whose first row's first
                            // column holds the total match count. That count is written into
                            // criteria.PagingInfo.TotalRecords, so the caller learns the total
                            // through the criteria it passed in.
                            dataIO.Read();
                            criteria.PagingInfo.TotalRecords = dataIO.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a missing paging result set, is wrapped in an
                // ApplicationException with the original as its inner exception, then handed to
                // EkException.ThrowException.
                EkException.ThrowException(new ApplicationException("Errors.ErrorRetrieving", ex));
            }

            return list;
        }

        #endregion
    }
}
