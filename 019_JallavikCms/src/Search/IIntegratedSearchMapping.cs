namespace Jallavik.Cms.Search
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    
    /// <summary>
    /// Manager to handle data related to user mapping for integrated Search
    /// </summary>
    public interface IIntegratedSearchMapping : ICmsObject
    {
        /// <summary>
        /// To add new integrated search mapping information of users in database
        /// </summary>
        /// <param name="mapping">Integrate Search mapping information</param>
        void Add(IntegratedSearchMappingData mapping);

        /// <summary>
        /// To update users mapping in database
        /// </summary>
        /// <param name="mapping">Integrate Search mapping information</param>
        void Update(IntegratedSearchMappingData mapping);

        /// <summary>
        /// To delete mapping information by Id
        /// </summary>
        /// <param name="id">Mapping id</param>
        void Delete(Guid id);

        /// <summary>
        /// To get information of a user from database
        /// </summary>
        /// <param name="id">Mapping ID</param>
        /// <returns>Integrated search mapping information</returns>
        IntegratedSearchMappingData Get(Guid id);
        
        /// <summary>
        /// To get all user information from database
        /// </summary>
        /// <returns>List of Integrated search mapping information</returns>
        List<IntegratedSearchMappingData> Get(); 
    }
}
