namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives
    using System.ServiceModel;
    using Microsoft.VisualBasic;
    #endregion

    /// <summary>
    /// Defines a set of methods for accessing Jallavik ExactTarget methods.
    /// </summary>
    public interface IExactTargetManager : ICmsObject {
        #region Seller
        /// <summary>
        /// Returns whether the given credentials authenticate.
        /// </summary>
        bool Authenticate(ExactTargetData exactTargetData);
        #endregion // seller
    }
}
