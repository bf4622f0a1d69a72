namespace Jallavik.Cms.Mobile {
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// An SQL data provider for device preview data.
    /// </summary>
    public class CmsDevicePreviewSqlRepository : BaseBusinessDal, IDevicePreviewRepository {
        /// <summary>
        /// Maps criteria properties to columns of DevicePreviewDevice_tbl. Only the criteria-based
        /// listing uses it, so a property missing here cannot be used there.
        /// </summary>
        private Dictionary<DevicePreviewProperty, string> columnMap = new Dictionary<DevicePreviewProperty, string>() {
            { DevicePreviewProperty.Brand, "DeviceBrand" },
            { DevicePreviewProperty.BreakpointId, "BreakpointId" },
            { DevicePreviewProperty.DeviceEnableSw, "DeviceEnableSw" },
            { DevicePreviewProperty.DeviceLandscapeSw, "DeviceLandscapeSw" },
            { DevicePreviewProperty.DeviceHeight, "DeviceHeight" },
            { DevicePreviewProperty.DevicePreviewDeviceId, "DevicePreviewDeviceId" },
            { DevicePreviewProperty.DeviceImgPath, "DeviceImgPath" },
            { DevicePreviewProperty.DeviceModel, "DeviceModelName" },
            { DevicePreviewProperty.DeviceOs, "DeviceOS" },
            { DevicePreviewProperty.DevicePreviewTemplateId, "DevicePreviewTemplateId" },
            { DevicePreviewProperty.DeviceThumbPath, "DeviceThumbPath" },
            { DevicePreviewProperty.DeviceUserAgent, "DeviceUserAgent" },
            { DevicePreviewProperty.FrameHeight, "DeviceFrHeight" },
            { DevicePreviewProperty.FrameOffsetX, "DeviceScrnXOffset" },
            { DevicePreviewProperty.FrameOffsetY, "DeviceScrnYOffset" },
            { DevicePreviewProperty.FrameWidth, "DeviceFrWidth" },
            { DevicePreviewProperty.WebBrowserWidth, "DeviceWidth" }
        };

        #region Fields
        private const string DevicePreviewUpsert = "cms_AddEditDevicePreviewDevice";
        private const string DevicePreviewDelete = "cms_DeleteDevicePreviewDevice";
        private const string DevicePreviewSelect = "cms_GetDevicePreviewDevice";
        private const string DevicePreviewsSelect = "cms_GetDevicePreviewDevices";
        private const string DevicePreviewTemplatesSelect = "cms_GetDevicePreviewTemplates";
        #endregion Fields

        #region Constructors

        /// <summary>
        /// Constructs the object.
        /// </summary>
        public CmsDevicePreviewSqlRepository(EkRequestInformation requestInformation) : base(requestInformation) {
            
        }
        #endregion Constructors

        #region Methods

        #region public

        /// <summary>
        /// Adds a device preview record to the database.
        /// </summary>
        /// <param name="preview">The device preview record to save.</param>
        public void AddDevicePreview(DevicePreviewData preview) {
            UpsertPreviewDevice(preview);
        }

        /// <summary>
        /// Deletes a device preview record by the given ID.
        /// </summary>
        /// <param name="id">The ID of the record to delete.</param>
        public void DeleteDevicePreview(long id) {
            using (var connection = new SqlConnection(RequestInformation.ConnectionString)) {
                using (var command = connection.CreateCommand()) {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = DevicePreviewDelete;

                    command.Parameters.Add(InParameter("Id", id, DbType.Int64, 8));

                    connection.Open();
                    command.ExecuteNonQuery();

                    return;
                }
            }
        }

        /// <summary>
        /// Gets a device preview record by the given ID.
        /// </summary>
        /// <param name="id">The ID of the record to retrieve.</param>
        /// <returns>The device preview record, or null is not found.</returns>
        public DevicePreviewData GetDevicePreview(long id) {
            using (var connection = new SqlConnection(RequestInformation.ConnectionString)) {
                using (var command = connection.CreateCommand()) {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = DevicePreviewSelect;

                    command.Parameters.Add(InParameter("Id", id, DbType.Int64, 8));
                    
                    connection.Open();

                    // CloseConnection ties the connection's lifetime to the reader. Returning from
                    // inside the using blocks still disposes the reader, command and connection.
                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection)) {
                        // Only the first row is read, so the ID is expected to match at most one
                        // record.
                        if (reader.Read()) {
                            return ReadDevicePreview(reader);
                        } 
                    }
                }
            }

            // Reached only when no row matched the ID.
            return null;
        }

        /// <summary>
        /// Retrieves all device preview data.
        /// </summary>
        /// <returns>A list of device preview records.</returns>
        public List<DevicePreviewData> GetDevicePreviews() {
            var previews = new List<DevicePreviewData>();

            using (var connection = new SqlConnection(RequestInformation.ConnectionString)) {
                using (var command = connection.CreateCommand()) {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = DevicePreviewsSelect;

                    connection.Open();

                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection)) {
                        while (reader.Read()) {
                            previews.Add(ReadDevicePreview(reader));
                        }
                    }
                }
            }

            return previews;
        }

        /// <summary>
        /// Retrieves all device preview data.
        /// </summary>
        /// <returns>A list of device preview records.</returns>
        public List<DevicePreviewData> GetDevicePreviews(Criteria<DevicePreviewProperty> criteria) {
            var previews = new List<DevicePreviewData>();

            using (var connection = new SqlConnection(RequestInformation.ConnectionString)) {
                using (var command = connection.CreateCommand()) {
                    // The criteria object sets the command text and its parameters. The reader
                    // below expects two result sets: the matching rows, then a single total count.
                    criteria.PopulateCommand(command, columnMap, "DevicePreviewDevice_tbl");

                    connection.Open();

                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection)) {
                        while (reader.Read()) {
                            previews.Add(ReadDevicePreview(reader));
                        }

                        // The second result set must hold one row with the count in column 0. If
                        // it is missing, GetInt32 throws.
                        reader.NextResult();

                        reader.Read();

                        // This is the total across all pages, not the number of rows returned
                        // here.
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return previews;
        }

        /// <summary>
        /// Gets a list of device preview templates.
        /// </summary>
        /// <returns>A list of device templates.</returns>
        public List<DevicePreviewTemplateData> GetDevicePreviewTemplates() {
            var previews = new List<DevicePreviewTemplateData>();

            using (var connection = new SqlConnection(RequestInformation.ConnectionString)) {
                using (var command = connection.CreateCommand()) {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = DevicePreviewTemplatesSelect;

                    connection.Open();

                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection)) {
                        while (reader.Read()) {
                            previews.Add(ReadDevicePreviewTemplate(reader));
                        }
                    }
                }
            }

            return previews;
        }

        /// <summary>
        /// Updates the setting for the indidual device when apply is clicked.
        /// </summary>
        /// <param name="id">The ID of the device to update.</param>
        /// <param name="enablePreview">The boolean setting for device preview, true or false.</param>
        public void UpdateDevicePreview(long id, bool enablePreview) {
            // Read-modify-write: the whole record is fetched so the upsert resends every column
            // unchanged except the flag. An unknown ID does nothing and raises no error.
            var preview = GetDevicePreview(id);

            if (preview != null) {
                preview.EnabledPreview = enablePreview;

                UpdateDevicePreview(preview);
            }
        }

        /// <summary>
        /// Updates an existing device in the database.
        /// </summary>
        /// <param name="preview">The device to update.</param>
        public void UpdateDevicePreview(DevicePreviewData preview) {
            // Uses the same procedure as adding. The Id parameter tells the procedure which case
            // applies.
            UpsertPreviewDevice(preview);
        }
        #endregion public

        #region private

        /// <summary>
        /// Inserts or updates a device preview record in the database.
        /// </summary>
        /// <param name="preview">The preview to save.</param>
        private void UpsertPreviewDevice(DevicePreviewData preview) {
            using (var connection = new SqlConnection(RequestInformation.ConnectionString)) {
                using (var command = connection.CreateCommand()) {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = DevicePreviewUpsert;

                    ReadSqlParameters(command, preview);

                    connection.Open();

                    command.ExecuteNonQuery();

                    // Id is an in/out parameter, so the procedure's value is only available after
                    // execution. After an add, preview.Id holds the new record's ID.
                    preview.Id = Convert.ToInt64(command.Parameters["Id"].Value);
                }
            }
        }

        /// <summary>
        /// Reads a data reader into a device preview record.
        /// </summary>
        /// <param name="reader">A reader to get device preview records from storage.</param>
        /// <returns>A device preview record.</returns>
        private DevicePreviewData ReadDevicePreview(DbDataReader reader) {
            DevicePreviewData preview = new DevicePreviewData();

            ReadDevicePreviewBase(reader, preview);

            // The record ID and link IDs are read after the shared fields. The template ID here is
            // only a reference, unlike in ReadDevicePreviewTemplate.
            preview.Id = EkFunctions.ReadDbLong(reader["DevicePreviewDeviceId"]);
            preview.BreakpointId = EkFunctions.ReadDbLong(reader["BreakpointId"]);
            preview.TemplateId = EkFunctions.ReadDbLong(reader["DevicePreviewTemplateId"]);

            return preview;
        }

        /// <summary>
        /// Reads a data reader into a device template record.
        /// </summary>
        /// <param name="reader">A reader to get device template records from storage.</param>
        /// <returns>A device template record.</returns>
        private DevicePreviewTemplateData ReadDevicePreviewTemplate(DbDataReader reader) {
            DevicePreviewTemplateData preview = new DevicePreviewTemplateData();

            // For a template row, the ID is the template's own ID.
            preview.Id = EkFunctions.ReadDbLong(reader["DevicePreviewTemplateId"]);

            ReadDevicePreviewBase(reader, preview);

            return preview;
        }

        /// <summary>
        /// Sets data shared between device preview and device preview template records.
        /// </summary>
        /// <param name="reader">The current row of a SQL reader.</param>
        /// <param name="preview">The defice preview data to set.</param>
        private void ReadDevicePreviewBase(DbDataReader reader, DevicePreviewTemplateData preview) {
            if (preview == null) {
                throw new ArgumentNullException("preview");
            }

            preview.Brand = EkFunctions.ReadDbString(reader["DeviceBrand"]);
            preview.Model = EkFunctions.ReadDbString(reader["DeviceModelName"]);
            preview.Os = EkFunctions.ReadDbString(reader["DeviceOS"]);
            preview.ViewportWidth = EkFunctions.ReadDbWholeNumber(reader["DeviceFrWidth"]);
            preview.ViewportHeight = EkFunctions.ReadDbWholeNumber(reader["DeviceFrHeight"]);
            preview.Width = EkFunctions.ReadDbWholeNumber(reader["DeviceWidth"]);
            preview.Height = EkFunctions.ReadDbWholeNumber(reader["DeviceHeight"]);
            preview.ViewportOffsetX = EkFunctions.ReadDbWholeNumber(reader["DeviceScrnXOffset"]);
            preview.ViewportOffsetY = EkFunctions.ReadDbWholeNumber(reader["DeviceScrnYOffset"]);
            // The switch columns are numeric. Any positive value means true, and zero or negative
            // means false.
            preview.EnabledPreview = EkFunctions.ReadDbWholeNumber(reader["DeviceEnableSw"]) > 0;
            preview.HasLandscape = EkFunctions.ReadDbWholeNumber(reader["DeviceLandscapeSw"]) > 0;
            preview.UserAgent = EkFunctions.ReadDbString(reader["DeviceUserAgent"]);
            preview.ImagePath = EkFunctions.ReadDbString(reader["DeviceImgPath"]);
            preview.ThumbnailPath = EkFunctions.ReadDbString(reader["DeviceThumbPath"]);
        }

        /// <summary>
        /// Sets command parameters from a device preview record.
        /// </summary>
        /// <param name="command">A SQL command to populate.</param>
        /// <param name="preview">The preview to read from.</param>
        private void ReadSqlParameters(SqlCommand command, DevicePreviewData preview) {
            // Sent as in/out so UpsertPreviewDevice can read back the ID assigned by the
            // procedure.
            command.Parameters.Add(InOutParameter("Id", preview.Id, DbType.Int64, 8));
            command.Parameters.Add(InParameter("Brand", preview.Brand, DbType.String, 50));
            command.Parameters.Add(InParameter("Model", preview.Model, DbType.String, 30));
            command.Parameters.Add(InParameter("Os", preview.Os, DbType.String, 30));
            command.Parameters.Add(InParameter("FrameWidth", preview.ViewportWidth, DbType.Int32, 4));
            command.Parameters.Add(InParameter("FrameHeight", preview.ViewportHeight, DbType.Int32, 4));
            command.Parameters.Add(InParameter("Width", preview.Width, DbType.Int32, 4));
            command.Parameters.Add(InParameter("Height", preview.Height, DbType.Int32, 4));
            command.Parameters.Add(InParameter("DeviceScreenOffsetX", preview.ViewportOffsetX, DbType.Int32, 4));
            command.Parameters.Add(InParameter("DeviceScreenOffsetY", preview.ViewportOffsetY, DbType.Int32, 4));
            // The bool flags are sent with an Int32 type, matching how the switch columns are read
            // back as numbers.
            command.Parameters.Add(InParameter("Enabled", preview.EnabledPreview, DbType.Int32, 4));
            command.Parameters.Add(InParameter("HasLandscape", preview.HasLandscape, DbType.Int32, 4));
            command.Parameters.Add(InParameter("UserAgent", preview.UserAgent, DbType.String, 512));
            // The size is the path's current length, or zero when the path is null.
            command.Parameters.Add(InParameter("ImagePath", preview.ImagePath, DbType.String, preview.ImagePath == null ? 0 : preview.ImagePath.Length));
            command.Parameters.Add(InParameter("ThumbnailPath", preview.ThumbnailPath, DbType.String, preview.ThumbnailPath == null ? 0 : preview.ThumbnailPath.Length));

            // IDs of zero or less are sent as database NULL, meaning no link. For example,
            // BreakpointId 0 becomes NULL, and 12 is sent as 12.
            object breakpointId = DBNull.Value;

            if (preview.BreakpointId > 0) {
                breakpointId = preview.BreakpointId;
            }

            command.Parameters.Add(InParameter("BreakpointId", breakpointId, DbType.Int64, 8));

            // Same rule as BreakpointId: a TemplateId of zero or less is stored as NULL.
            object templateId = DBNull.Value;

            if (preview.TemplateId > 0) {
                templateId = preview.TemplateId;
            }

            command.Parameters.Add(InParameter("TemplateId", templateId, DbType.Int64, 8));
        }
        #endregion private
        #endregion Methods
    }
}
