/*
 * Exposes templates through add, update, delete, single-item and list operations, forwarding each
 * call to a template service obtained from ObjectFactory. Every public method logs any exception
 * through EkException.LogException and rethrows it with its original stack. The service is built
 * from RequestInformation on first access and cached for the life of this manager.
 */
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Content
{
    /// <summary>
    /// Provides access to Templates.
    /// </summary>
    public class TemplateManager : CmsApi<TemplateManager>
    {
        /// <summary>
        /// Null until TemplateService is first read. After that it is the single service instance
        /// used by every method.
        /// </summary>
        private ITemplateManager _templateService;

        public TemplateManager(): base()
        {
        }

        public TemplateManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected ITemplateManager TemplateService
        {
            get
            {
                // Builds the service only while the field is empty. This is the same caching as
                // the one-line form used by the other managers.
                if (_templateService == null)
                {
                    _templateService = ObjectFactory.GetTemplateManager(RequestInformation);
                }
                return _templateService;
            }
        }

        public TemplateData Add(TemplateData templateData)
        {
            try
            {
                return TemplateService.Add(templateData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TemplateData Update(TemplateData templateData)
        {
            try
            {
                return TemplateService.Update(templateData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// templateId is not range-checked here. Zero or a negative id reaches the service
        /// unchanged.
        /// </summary>
        public void Delete(long templateId)
        {
            try
            {
                TemplateService.Delete(templateId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TemplateData GetItem(long templateId)
        {
            try
            {
                return TemplateService.GetItem(templateId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the service's list as is, and a null criteria object is passed through.
        /// </summary>
        public List<TemplateData> GetList(TemplateCriteria criteria)
        {
            try
            {
                return TemplateService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }
}
