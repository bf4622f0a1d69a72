using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Framework.Messaging
{
    /// <summary>
    /// This class is used for managing CMS messaging types
    /// </summary>
    /// <example>
    /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessageType.cs" region="CmsMessageTypeMethods" lang="cs" />
    /// </example>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Settings.CmsMessageTypeManager")]
    public class CmsMessageType : CmsApi<CmsMessageType>
    
    {
        ICmsMessageType _messageTypeService;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary>   
        public CmsMessageType() { }

        /// <summary>
        /// Constructor allows account to be configured.
        /// </summary> 
        public CmsMessageType(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// Gets or sets the service object.
        /// </summary>  
        protected ICmsMessageType MessageTypeService
        {
            get
            {
                if (_messageTypeService == null)
                {
                    _messageTypeService = ObjectFactory.GetCmsMessageType(RequestInformation);
                }
                return _messageTypeService;
            }
        }
        /// <summary>
        /// Adds a new messagetype via the Jallavik API.
        /// </summary>
        /// <param name="messageType"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessageType.cs" region="AddCmsMessageType" lang="cs" />
        /// </example>
        public void Add(CmsMessageTypeData messageType)
        {
            try
            {
                MessageTypeService.Add(messageType);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a messagetype via the Jallavik API.
        /// </summary>
        /// <param name="messageType"></param>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessageType.cs" region="UpdateCmsMessageType" lang="cs" />
        /// </example>
        public void Update(CmsMessageTypeData messageType)
        {
            try
            {
                MessageTypeService.Update(messageType);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Deletes a messagetype.
        /// </summary>
        /// <param name="id"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessageType.cs" region="DeleteMessageType" lang="cs" />
        /// </example>
        public void Delete(Int64 id)
        {
            try
            {
                MessageTypeService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a CmsMessageType.
        /// </summary>
        /// <param name="id"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessageType.cs" region="GetMessageTypeByID" lang="cs" /> 
        /// </example>
        public CmsMessageTypeData GetItem(Int64 id)
        {
            try
            {
                return MessageTypeService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of messagetypes
        /// </summary>
        /// <param name="criteria"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessageType.cs" region="GetCmsMessageTypesList" lang="cs" />
        /// </example>
        public List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria)
        {
            try
            {
                return MessageTypeService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Gets a list of replacement tokens for the given message type
        /// </summary>
        /// <param name="messageTypeId"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessageType.cs" region="GetTokenList" lang="cs" />
        /// </example>        
        public List<string> GetTokenList(long messageTypeId)
        {
            return MessageTypeService.GetTokenList(messageTypeId);
        }
    }
}
