namespace Jallavik.Cms.Framework.Services.Content
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Interfaces.Context;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the TemplateService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class TemplateServiceClient : ServiceClient<ITemplateManager>, ITemplateManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the TemplateServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public TemplateServiceClient() : base("TemplateService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the TemplateServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public TemplateServiceClient(string authenticationToken) : base("TemplateService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the specified templateData.
        /// </summary>
        /// <param name="templateData">The templateData.</param>
        /// <returns>A TemplateData</returns>
        public TemplateData Add(TemplateData templateData)
        {
            try
            {
                // The Id assigned by the service is written back onto the caller's templateData.
                // Other fields are only on the returned object.
                var added = this.ServiceInstance.Add(templateData);
                templateData.Id = added.Id;
                return added;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specified templateData.
        /// </summary>
        /// <param name="templateData">The templateData.</param>
        /// <returns>A TemplateData</returns>
        public TemplateData Update(TemplateData templateData)
        {
            try
            {
                return this.ServiceInstance.Update(templateData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes the specified template data.
        /// </summary>
        /// <param name="templateDataId">The template data identifier.</param>
        public void Delete(long templateDataId)
        {
            try
            {
                this.ServiceInstance.Delete(templateDataId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a specified templatedata.
        /// </summary>
        /// <param name="templateDataId">The unique id for the templatedata.</param>
        /// <returns>A single unique TemplateData</returns>
        public TemplateData GetItem(long templateDataId)
        {
            try
            {
                return this.ServiceInstance.GetItem(templateDataId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of TemplateData based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of TemplateData.</param>
        /// <returns>A list of TemplateData</returns>
        public List<TemplateData> GetList(TemplateCriteria criteria)
        {
            try
            {
                // The ref call may return a different criteria instance. Only the total record
                // count is copied back to the caller.
                TemplateCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                // Callers paging through templates read the total from their own criteria after
                // this call returns.
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of TemplateData based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of TemplateData.</param>
        /// <returns>A list of TemplateData</returns>
        List<TemplateData> ITemplateManager.GetListRef(ref TemplateCriteria criteria)
        {
            // The caller's ref variable keeps the same object, now updated with the total record
            // count.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Gets or sets request information details including performance and auditing.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // The ICmsObject property passes through to the ServiceClient base.
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
