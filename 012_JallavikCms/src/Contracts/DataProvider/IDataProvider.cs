namespace Jallavik.Cms.Contracts.DataProvider
{
    using System;
    using System.Data;

    /// <summary>
    /// Represents methods exposed by a CMS data provider
    /// </summary>
    public interface IDataProvider
    {

        /// <summary>
        /// Executes a database command, accepting an Action argument
        /// </summary>
        /// <param name="dbCommand">IDbCommand</param>
        /// <param name="action">Action</param>
        void Execute(IDbCommand dbCommand, Action<IDataReader> action);
    }
}
