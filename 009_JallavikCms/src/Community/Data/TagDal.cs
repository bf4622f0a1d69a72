namespace Jallavik.Cms.Community.Data
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Net;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public class TagDal : Jallavik.Cms.Community.Data.CommunityDal
    {
        #region Constants

        private const string Proc_SaveTag = "cms_SaveTag";
        private const string Proc_TagObject = "cms_TagObject";
        private const string Proc_TagObjectWithText = "cms_TagObjectWithText";
        private const string Proc_DeleteTag = "cms_DeleteTag";
        private const string Proc_DeleteObjectTag = "cms_DeleteObjectTag";
        private const string Proc_DeleteObjectTags = "cms_DeleteObjectTags";
        private const string Proc_GetTagById = "cms_GetTagById";
        private const string Proc_GetTagStatistics = "cms_GetTagStatistics";
        private const string Proc_GetTagByText = "cms_GetTagByText";
        private const string Proc_GetTagCloud = "cms_GetTagCloud";
        private const string Proc_GetObjectTags = "cms_GetObjectTags";
        private const string Proc_GetAllTags = "cms_GetAllTags";
        private const string Proc_GetRelatedTags = "cms_GetRelatedTags";
        private const string Proc_GetTagRelatedObjects = "cms_GetTagRelatedObjects";
        private const string Proc_GetRelatedObjectsByTag = "cms_GetRelatedObjectsByTag";
        private const string Proc_GetTagRelatedContent = "cms_GetTagRelatedContent";
        private const string Proc_GetTagRelatedUsers = "cms_GetTagRelatedUsers";

        #endregion

        #region Constructors

        public TagDal(EkRequestInformation requestInformation)
            : base(requestInformation) { }

        #endregion

        #region Public Methods

        public long SaveTag(TagData tag)
        {
            long id = -1;
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_SaveTag;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("text", tag.Text, DbType.String, 50, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", tag.LanguageId, DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("type", Convert.ToInt32(tag.Type), DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tag.Id, DbType.Int64, 8, ParameterDirection.InputOutput));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                        id = EkFunctions.ReadDbLongNumber(command.Parameters["tagId"].Value, -1);
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException sqle)
            {
                if (sqle.Message.Contains("fk_tag_tbl_language_type"))
                {
                    throw new CmsException("Invalid LanguageID supplied for TagData");
                }
                else
                {
                    EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorSaving, sqle));
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorSaving, ex));
            }
            return id;
        }

        public long TagObject(string tagText, int languageId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            long tagId = 0;
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TagObjectWithText;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Output));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("text", tagText, DbType.String, 50, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", Convert.ToInt32(objectType), DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId ", userId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                        tagId = (long)command.Parameters["tagId"].Value;
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorSavingObjectTag, ex));
            }
            return tagId;
        }

        public void TagObject(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TagObject;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", Convert.ToInt32(objectType), DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId ", userId, DbType.Int64, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorSavingObjectTag, ex));
            }
        }

        public void DeleteAllTagsOnObject(long objectId, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteObjectTags;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", Convert.ToInt32(objectType), DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorDeletingTags, ex));
            }
        }

        public void DeleteAllUserTagsOnObject(long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteObjectTags;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", Convert.ToInt32(objectType), DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId ", userId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorDeletingTags, ex));
            }
        }

        public void DeleteTagOnObject(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteObjectTag;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", Convert.ToInt32(objectType), DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId ", userId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorDeletingTag, ex));
            }
        }

        public void DeleteTag(long tagId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteTag;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorDeletingTag, ex));
            }
        }

        public void DeleteUserTag(long tagId, long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteObjectTag;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId", userId, DbType.Int64, 8, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorDeleting, ex));
            }
        }

        public void DeleteAllTagsByUser(long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteObjectTags;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId", userId, DbType.Int64, 8, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorDeletingTags, ex));
            }
        }

        public TagData GetTagById(long tagId)
        {
            TagData data = null;
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTagById;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                SetTagDataOrdinals(reader);
                                data = GetTagFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingTag, ex));
            }
            return data;
        }

        public Dictionary<EkEnumeration.CMSObjectTypes, long> GetTagStatistics(long tagId)
        {
            Dictionary<EkEnumeration.CMSObjectTypes, long> data = new Dictionary<EkEnumeration.CMSObjectTypes, long>();       

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTagStatistics;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                data.Add((EkEnumeration.CMSObjectTypes)reader.GetInt32(0), (long)reader.GetInt32(1));        
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingTag, ex));
            }
            return data;
        }

        public TagData GetTagByText(string text, int languageId)
        {
            TagData data = null;
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTagByText;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 50, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("text", text, DbType.String, 50, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                SetTagDataOrdinals(reader);
                                data = GetTagFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingTag, ex));
            }
            return data;
        }

        public Collection<TagData> GetTags(TagRequestData requestData, out int totalRecords)
        {
            Collection<TagData> data = new Collection<TagData>();
            totalRecords = 0;

            string direction = (requestData.OrderByDirection == EkEnumeration.OrderByDirection.Ascending) ? "asc" : "desc";
            string orderByField = "Text";
            switch (requestData.OrderBy)
            {
                case TagOrderBy.Usage:
                    orderByField = "TaggedCount";
                    break;
                case TagOrderBy.Text:
                default:
                    orderByField = "Text";
                    break;
            }
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetAllTags;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("pageSize", requestData.PageSize, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("pageIndex", requestData.PageIndex, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageId", requestData.LanguageId, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("tagType", (int)requestData.TagTypes, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("orderBy", orderByField, DbType.String, 50));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("order", direction, DbType.String, 5));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("totalRecords", 0, DbType.Int32, 4));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        bool requiresOrdinalUpdates = true;

                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                if (requiresOrdinalUpdates)
                                {
                                    requiresOrdinalUpdates = false;
                                    SetTagDataOrdinals(reader);
                                }
                                data.Add(GetTagFromReader(reader));
                            }
                        }

                        totalRecords = (int)command.Parameters["totalRecords"].Value;
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingTags, ex));
            }

            return data;

        }

        public Collection<TagData> GetRelatedTags(long tagId, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            return GetRelatedTags(tagId, string.Empty, objectType, languageId);
        }

        public Collection<TagData> GetRelatedTags(string tagText, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            return GetRelatedTags(0, tagText, objectType, languageId);
        }

        private Collection<TagData> GetRelatedTags(long tagId, string tagText, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            Collection<TagData> results = new Collection<TagData>();
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetRelatedTags;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("text", tagText, DbType.String, 50, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", (int)objectType, DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 4, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        bool requiresOrdinalUpdates = true;

                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                if (requiresOrdinalUpdates)
                                {
                                    requiresOrdinalUpdates = false;
                                    SetTagDataOrdinals(reader);
                                }
                                results.Add(GetTagFromReader(reader));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingTags, ex));
            }
            return results;
        }

        public Collection<TagData> GetObjectTags(long objectId, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            Collection<TagData> data = new Collection<TagData>();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetObjectTags;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", (int)objectType, DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 4, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        bool requiresOrdinalUpdates = true;

                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                if (requiresOrdinalUpdates)
                                {
                                    requiresOrdinalUpdates = false;
                                    SetTagDataOrdinals(reader);
                                }
                                data.Add(GetTagFromReader(reader));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingTags, ex));
            }

            return data;
        }

        public TagCloud GetTagCloud(TagCloudRequestData request, out int totalRecords)
        {
            if (request == null)
            {
                EkException.ThrowException(new ArgumentNullException("request"));
            }

            TagCloud cloud = new TagCloud();
            cloud.ObjectType = request.ObjectType;
            totalRecords = 0;

            string direction = (request.OrderByDirection == EkEnumeration.OrderByDirection.Ascending) ? "asc" : "desc";
            string orderByField = "Text";
            switch (request.OrderBy)
            {
                case TagOrderBy.Usage:
                    orderByField = "TaggedCount";
                    break;
                case TagOrderBy.Text:
                default:
                    orderByField = "Text";
                    break;
            }

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTagCloud;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("objectType", (int)request.ObjectType, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageId", request.LanguageId, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("pageSize", request.PageSize, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("orderBy", orderByField, DbType.String, 50));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("order", direction, DbType.String, 5));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("totalRecords", null, DbType.Int32, 4));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif

                        bool requiresOrdinalUpdates = true;
                        int totalOrdinal = 0;

                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                if (requiresOrdinalUpdates)
                                {
                                    requiresOrdinalUpdates = false;
                                    SetTagDataOrdinals(reader);
                                    totalOrdinal = reader.GetOrdinal("TaggedCount");
                                }

                                TagCloudItem item = new TagCloudItem();
                                item.Tag = GetTagFromReader(reader);
                                item.Count = reader.GetInt32(totalOrdinal);

                                cloud.Tags.Add(item);
                            }
                        }

                        totalRecords = (int)command.Parameters["totalRecords"].Value;
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingTagCloud, ex));
            }

            return cloud;
        }
        public Collection<long> GetRelatedObjects(long objectId, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            Collection<long> objectIds = new Collection<long>();
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTagRelatedObjects;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", (int)objectType, DbType.Int32, 4, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 4, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                objectIds.Add(reader.GetInt64(0));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingRelatedObjects, ex));
            }
            return objectIds;
        }
        public Collection<long> GetRelatedObjectsByTag(long tagId, EkEnumeration.CMSObjectTypes objectType)
        {
            Collection<long> objectIds = new Collection<long>();
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetRelatedObjectsByTag;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("tagId", tagId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectType", (int)objectType, DbType.Int32, 4, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                objectIds.Add(reader.GetInt64(0));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingRelatedObjects, ex));
            }
            return objectIds;
        }

        public Collection<UserData> GetRelatedUsers(long userId, int languageId)
        {
            Collection<UserData> users = new Collection<UserData>();
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTagRelatedUsers;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId", userId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 4, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        UserData user = null;
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                user = new UserData();
                                user.Id = reader.GetInt64(0);
                                user.FirstName = reader.GetString(1);
                                user.LastName = reader.GetString(2);
                                user.Username = reader.GetString(3);
                                user.Email = reader.IsDBNull(4) ? string.Empty : reader.GetString(4);
                                user.Avatar = reader.IsDBNull(5) ? string.Empty : reader.GetString(5);
                                user.DisplayName = reader.IsDBNull(6) ? string.Empty : reader.GetString(6);
                                users.Add(user);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingRelatedUsers, ex));
            }
            return users;
        }

        public Collection<ContentData> GetRelatedContent(long contentId, int languageId)
        {
            Collection<ContentData> data = new Collection<ContentData>();
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTagRelatedContent;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("contentId", contentId, DbType.Int64, 8, ParameterDirection.Input));
                        command.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", languageId, DbType.Int64, 4, ParameterDirection.Input));

                        connection.Open();
#if DEBUG
                        ShowSqlCommand(command);
#endif
                        ContentData content = null;
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                content = new ContentData();
                                content.Id = reader.GetInt64(0);
                                content.Title = reader.IsDBNull(1) ? string.Empty : reader.GetString(1);
                                content.Status = reader.IsDBNull(2) ? string.Empty : reader.GetString(2);
                                content.LanguageId = reader.GetInt32(3);
                                content.UserId = reader.GetInt64(4);
                                content.FolderId = reader.GetInt64(5);
                                content.ContType = reader.GetInt32(6);
                                content.IsPublished = Convert.ToBoolean(reader.GetInt32(7));
                                content.IsPrivate = reader.GetBoolean(8);
                                content.Teaser = reader.IsDBNull(9) ? string.Empty : reader.GetString(9);
                                data.Add(content);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.Tag_ErrorRetrievingRelatedContent, ex));
            }
            return data;
        }

        public bool IsValidUser(long userId)
        {
            int count = 0;
            using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
            using (SqlCommand command = connection.CreateCommand())
            {
                command.CommandText = @"select count(user_id) 
                                            from users
                                            where user_id = @userId";
                command.CommandType = CommandType.Text;

                command.Parameters.Add(SqlDbParameter.SqlInParameter("userId", userId, DbType.Int64, 8));

                connection.Open();
                count = (int) command.ExecuteScalar();
            }
            return (count > 0);
        }

        public bool IsValidCommunityGroup(long communityGroupId)
        {
            int count = 0;
            using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
            using (SqlCommand command = connection.CreateCommand())
            {
                command.CommandText = @"select count(community_group_id) 
                                            from usergroups
                                            where community_group_id = @communityGroupId";
                command.CommandType = CommandType.Text;

                command.Parameters.Add(SqlDbParameter.SqlInParameter("communityGroupId", communityGroupId, DbType.Int64, 8));

                connection.Open();
                count = (int)command.ExecuteScalar();
            }
            return (count > 0);
        }

        public bool IsValidContent(long contentId)
        {
            int count = 0;
            using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
            using (SqlCommand command = connection.CreateCommand())
            {
                command.CommandText = @"select count(content_id) 
                                            from content
                                            where content_id = @contentId";
                command.CommandType = CommandType.Text;

                command.Parameters.Add(SqlDbParameter.SqlInParameter("contentId", contentId, DbType.Int64, 8));

                connection.Open();
                count = (int)command.ExecuteScalar();
            }
            return (count > 0);
        }

        public bool IsValidLibraryItem(long libraryId)
        {
            int count = 0;
            using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
            using (SqlCommand command = connection.CreateCommand())
            {
                command.CommandText = @"select count(lib_id) 
                                            from library
                                            where lib_id = @Id";
                command.CommandType = CommandType.Text;

                command.Parameters.Add(SqlDbParameter.SqlInParameter("Id", libraryId, DbType.Int64, 8));

                connection.Open();
                count = (int)command.ExecuteScalar();
            }
            return (count > 0);
        }

        public List<TagData> GetList(TagCriteria criteria)
        {
            List<TagData> returnValue = new List<TagData>();
            Dictionary<TagProperty, string> columnMap = this.GetColumnMap();
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        criteria.PopulateCommand(command, columnMap, "tag_tbl");

                        connection.Open();
#if DEBUG
                        Jallavik.Cms.Community.Data.CommunityDal.ShowSqlCommand(command);
#endif
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                returnValue.Add(this.GetTagDataFromReader(reader));
                            }
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return returnValue;
        }

        #endregion

        #region Private Methods

        private TagData GetTagDataFromReader(DbDataReader reader)
        {
            return new TagData
            {
                Id = EkFunctions.ReadDbLong(reader["Id"]),
                LanguageId = EkFunctions.ReadIntegerValue(reader["LanguageId"], 0),
                Text = EkFunctions.ReadDbString(reader["Text"]),
                Type = (TagTypes)reader["Type"]
            };
        }
   
        private Dictionary<TagProperty, string> GetColumnMap()
        {
            return new Dictionary<TagProperty, string>
                {
                    { TagProperty.Id, "Id" },
                    { TagProperty.LanguageId, "LanguageId" },
                    { TagProperty.Text, "Text" },
                    { TagProperty.Type, "Type" }
                };
        }

        private int ordinalTagId;
        private int ordinalLanguageId = 1;
        private int ordinalText = 2;
        private int ordinalType = 3;
        private int ordinalTotalCount = 4;

        private void SetTagDataOrdinals(DbDataReader reader)
        {
            ordinalTagId = reader.GetOrdinal("Id");
            ordinalLanguageId = reader.GetOrdinal("LanguageId");
            ordinalText = reader.GetOrdinal("Text");
            ordinalType = reader.GetOrdinal("Type");

            ordinalTotalCount = reader.GetOrdinal("TaggedCount");
        }

        private TagData GetTagFromReader(DbDataReader reader)
        {
            return new TagData
            {
                Id = reader.GetInt64(ordinalTagId),
                LanguageId = reader.GetInt32(ordinalLanguageId),
                Text = reader.GetString(ordinalText),
                Type = (TagTypes)reader.GetInt32(ordinalType),
                TotalUsedCount = reader.GetInt32(ordinalTotalCount)
            };
        }
        #endregion

    }
}
