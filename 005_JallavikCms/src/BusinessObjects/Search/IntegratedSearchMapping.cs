namespace Jallavik.Cms.BusinessObjects.Search
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms.BusinessObjects.Search.DataIO;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Search;

    /// <summary>
    /// The integrated search mappings (ObjectFactory.GetIntegratedSearchMapping): a folder of files
    /// that the search server crawls at a start address is shown under a virtual directory of the
    /// site (031's SearchConverter, 005's IntegratedSearchPathResultRule). A mapping needs both,
    /// and is checked before it is stored through IntegratedSearchMappingDal.
    /// </summary>
    public class IntegratedSearchMapping : CmsBusinessObject, IIntegratedSearchMapping
    {
        private IntegratedSearchMappingDal _dal;

        public IntegratedSearchMapping() { }

        public IntegratedSearchMapping(EkRequestInformation requestInformation) : base(requestInformation) { }

        private IntegratedSearchMappingDal Dal
        {
            get { return _dal ?? (_dal = new IntegratedSearchMappingDal(RequestInformation)); }
        }

        /// <summary>Stores a new mapping; one without an id is given a new one.</summary>
        public void Add(IntegratedSearchMappingData mapping)
        {
            Log.WriteStartMethod();
            Validate(mapping);
            try
            {
                if (mapping.Id == Guid.Empty)
                {
                    mapping.Id = Guid.NewGuid();
                }
                Dal.Add(mapping);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Update(IntegratedSearchMappingData mapping)
        {
            Log.WriteStartMethod();
            Validate(mapping);
            try
            {
                Dal.Update(mapping);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Delete(Guid id)
        {
            Log.WriteStartMethod();
            try
            {
                Dal.Delete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>The mapping with the id, or null.</summary>
        public IntegratedSearchMappingData Get(Guid id)
        {
            var criteria = new Criteria<IntegratedSearchMappingProperty>();
            criteria.AddFilter(IntegratedSearchMappingProperty.Id, CriteriaFilterOperator.EqualTo, id);
            return Read(criteria).FirstOrDefault();
        }

        /// <summary>Every mapping, by start address.</summary>
        public List<IntegratedSearchMappingData> Get()
        {
            var criteria = new Criteria<IntegratedSearchMappingProperty>(IntegratedSearchMappingProperty.StartAddress);
            criteria.PagingInfo.RecordsPerPage = 0;
            return Read(criteria);
        }

        private List<IntegratedSearchMappingData> Read(Criteria<IntegratedSearchMappingProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return Dal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The converters and the path rule read a mapping's start address and virtual directory
        /// as text: a mapping without either is refused.
        /// </summary>
        private static void Validate(IntegratedSearchMappingData mapping)
        {
            if (mapping == null || string.IsNullOrWhiteSpace(mapping.StartAddress) || string.IsNullOrWhiteSpace(mapping.VirtualDirectory))
            {
                throw new CmsException("An integrated search mapping needs a start address and a virtual directory.");
            }
        }
    }
}
