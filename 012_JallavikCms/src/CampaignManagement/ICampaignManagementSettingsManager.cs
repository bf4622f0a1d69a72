#region Using Directives

using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Defines a set of methods for accessing Jallavik Collection API methods.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CampaignManagementSettingsData))]
    [ServiceKnownType(typeof(List<string>))]
    public partial interface ICampaignManagementSettingsManager : ICmsObject { }
}
