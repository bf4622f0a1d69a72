using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.Mobile;

namespace Jallavik.ASM.BrameRia.Tests
{
    /// <summary>The site's request information: the site at "/", English content, no database.</summary>
    public class TestRequestInfoProvider : Jallavik.Cms.IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation { SitePath = "/", ContentLanguage = 1033, DefaultContentLanguage = 1033 };
        }
    }

    /// <summary>
    /// The site's adaptive image settings in memory (the site keeps them in SQL Server): images of
    /// the library's image folder of any size are resized, the query string TargetTypeID names
    /// the breakpoint.
    /// </summary>
    public class InMemoryAdaptiveImageSettings : IAdaptiveImageSetting
    {
        public EkRequestInformation RequestInformation { get; set; }

        public AdaptiveImageSettingData GetSettings()
        {
            return new AdaptiveImageSettingData
            {
                Id = 1, ImageSizeThresholdKB = 0, Level1CacheSize = 100, Level2CacheSize = 10, Level2CacheItemThresholdKB = 256,
                EnableL2Caching = true, DirectAccessQueryString = "TargetTypeID", IncludePathList = new List<string> { "~/uploadedimages/" }, CacheFolder = "",
            };
        }

        public void SaveSettings(AdaptiveImageSettingData setting) { throw new NotSupportedException(); }
    }

    /// <summary>The site's device breakpoints in memory: a phone's, 40 pixels wide.</summary>
    public class InMemoryBreakpoints : IDeviceBreakpointManager
    {
        public EkRequestInformation RequestInformation { get; set; }

        public List<DeviceBreakpointData> GetList(DeviceBreakpointCriteria criteria)
        {
            return new List<DeviceBreakpointData>
            {
                new DeviceBreakpointData { Id = 1, Name = "Phone", FileLabel = "phone", Width = 40, AdaptiveImageData = new DeviceBreakpointImageSizeData { Enabled = true, Width = 40, FileLabel = "phone" } },
            };
        }

        public DeviceBreakpointData Add(DeviceBreakpointData deviceBreakpointData) { throw new NotSupportedException(); }
        public DeviceBreakpointData Update(DeviceBreakpointData deviceBreakpointData) { throw new NotSupportedException(); }
        public void Delete(long id) { throw new NotSupportedException(); }
        public DeviceBreakpointData GetItem(long id) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// The site database's user table, as the stored procedure get_authenticateinfo reads it (by
    /// name, or by id and login token): one user, "editor", password "s3cret" (stored as its
    /// SHA-384 hash), user id 5, login token 7. Any other command finds nothing.
    /// </summary>
    public class TestDb : DbProviderFactory
    {
        public const string Invariant = "Jallavik.Tests.Db";
        public static readonly TestDb Instance = new TestDb();

        public override DbConnection CreateConnection() { return new Connection(); }
        public override DbCommand CreateCommand() { return new Command(); }
        public override DbParameter CreateParameter() { return new Parameter(); }

        private static DataTable Answer(Command command)
        {
            var table = new DataTable();
            foreach (string column in new[] { "user_name", "user_pwd" })
            {
                table.Columns.Add(column, typeof(string));
            }
            table.Columns.Add("user_id", typeof(long));
            table.Columns.Add("login_identification", typeof(int));
            var values = command.Parameters.Cast<DbParameter>().ToDictionary(p => p.ParameterName, p => p.Value);
            object name, id, token;
            if (command.CommandText == "get_authenticateinfo"
                && ((values.TryGetValue("inUserName", out name) && (string)name == "editor")
                    || (values.TryGetValue("inUserId", out id) && values.TryGetValue("inLoginToken", out token) && (long)id == 5 && (int)token == 7)))
            {
                table.Rows.Add("editor", EkFunctions.HashPassword("s3cret", false), 5L, 7);
            }
            return table;
        }

        private class Connection : DbConnection
        {
            private ConnectionState state;
            public override string ConnectionString { get; set; }
            public override string Database { get { return "site"; } }
            public override string DataSource { get { return "memory"; } }
            public override string ServerVersion { get { return "1"; } }
            public override ConnectionState State { get { return state; } }
            public override void Open() { state = ConnectionState.Open; }
            public override void Close() { state = ConnectionState.Closed; }
            public override void ChangeDatabase(string databaseName) { }
            protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { throw new NotSupportedException(); }
            protected override DbCommand CreateDbCommand() { return new Command { Connection = this }; }
        }

        private class Command : DbCommand
        {
            private readonly Parameters parameters = new Parameters();
            public override string CommandText { get; set; }
            public override int CommandTimeout { get; set; }
            public override CommandType CommandType { get; set; }
            public override bool DesignTimeVisible { get; set; }
            public override UpdateRowSource UpdatedRowSource { get; set; }
            protected override DbConnection DbConnection { get; set; }
            protected override DbParameterCollection DbParameterCollection { get { return parameters; } }
            protected override DbTransaction DbTransaction { get; set; }
            public override void Cancel() { }
            public override void Prepare() { }
            protected override DbParameter CreateDbParameter() { return new Parameter(); }
            protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { return Answer(this).CreateDataReader(); }
            public override int ExecuteNonQuery() { return 0; }
            public override object ExecuteScalar() { DataTable table = Answer(this); return table.Rows.Count == 0 ? null : table.Rows[0][0]; }
        }

        private class Parameter : DbParameter
        {
            public override DbType DbType { get; set; }
            public override ParameterDirection Direction { get; set; }
            public override bool IsNullable { get; set; }
            public override string ParameterName { get; set; }
            public override string SourceColumn { get; set; }
            public override bool SourceColumnNullMapping { get; set; }
            public override DataRowVersion SourceVersion { get; set; }
            public override int Size { get; set; }
            public override object Value { get; set; }
            public override void ResetDbType() { }
        }

        private class Parameters : DbParameterCollection
        {
            private readonly List<DbParameter> list = new List<DbParameter>();
            public override int Count { get { return list.Count; } }
            public override object SyncRoot { get { return list; } }
            public override int Add(object value) { list.Add((DbParameter)value); return list.Count - 1; }
            public override void AddRange(Array values) { foreach (object value in values) Add(value); }
            public override void Clear() { list.Clear(); }
            public override bool Contains(object value) { return list.Contains(value); }
            public override bool Contains(string value) { return IndexOf(value) >= 0; }
            public override void CopyTo(Array array, int index) { ((ICollection)list).CopyTo(array, index); }
            public override IEnumerator GetEnumerator() { return list.GetEnumerator(); }
            public override int IndexOf(object value) { return list.IndexOf((DbParameter)value); }
            public override int IndexOf(string parameterName) { return list.FindIndex(p => p.ParameterName == parameterName); }
            public override void Insert(int index, object value) { list.Insert(index, (DbParameter)value); }
            public override void Remove(object value) { list.Remove((DbParameter)value); }
            public override void RemoveAt(int index) { list.RemoveAt(index); }
            public override void RemoveAt(string parameterName) { list.RemoveAt(IndexOf(parameterName)); }
            protected override DbParameter GetParameter(int index) { return list[index]; }
            protected override DbParameter GetParameter(string parameterName) { return list[IndexOf(parameterName)]; }
            protected override void SetParameter(int index, DbParameter value) { list[index] = value; }
            protected override void SetParameter(string parameterName, DbParameter value) { list[IndexOf(parameterName)] = value; }
        }
    }
}

namespace Jallavik.ASM.BrameRia.Tests
{
    /// <summary>The site's settings without SQL Server: its variables are the defaults of a new site.</summary>
    public class InMemorySite : Jallavik.Cms.Site.EkSite, Jallavik.Cms.Settings.ISite
    {
        IDictionary Jallavik.Cms.Settings.ISite.GetSiteVariableDictionary()
        {
            return new Hashtable { { "AsynchStaging", "0" }, { "ADAuthentication", "0" }, { "ADIntegration", "0" }, { "ADAutoUserAdd", "0" }, { "ADAutoUserAddType", Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.Author }, { "ADAutoUserToGroup", "0" } };
        }
    }
}
