namespace Jallavik.Cms.Settings.Authoring
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;
    using Jallavik.Cms.Common;

    #region IStyleManager

    /// <summary>
    /// Contract for style management
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(StyleCriteria))]
    [ServiceKnownType(typeof(StyleData))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface IStyleManager : ICmsObject
    {
        /// <summary>
        /// Adds new style
        /// </summary>
        /// <param name="ctaData">object represents new style item</param>
        /// <returns>a StyleData</returns>
        [OperationContract(Action = "Add", Name = "Add")]
        StyleData Add(StyleData ctaData);

        /// <summary>
        /// Updates an existing style
        /// </summary>
        /// <param name="ctaData">object represents style to update</param>
        /// <returns>a StyleData</returns>
        [OperationContract(Action = "Update", Name = "Update")]
        StyleData Update(StyleData ctaData);

        /// <summary>
        /// Retrieves style by id
        /// </summary>
        /// <param name="id">Style Id</param>
        /// <returns>a StyleData</returns>
        [OperationContract(Action = "GetItem", Name = "GetItem")]
        StyleData GetItem(long id);

        /// <summary>
        /// Delete style by id
        /// </summary>
        /// <param name="id">Style Id</param>
        [OperationContract(Action = "Delete", Name = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets styles by criteria
        /// </summary>
        /// <param name="styleCriteria">object represents style criteria</param>
        /// <returns>a list of StyleData</returns>
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<StyleData> GetList(StyleCriteria styleCriteria);
    }
    #endregion
}
