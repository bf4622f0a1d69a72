/*
 * Base for profile tabs that show a taxonomy tree. On load it asks the subclass for the nodes and
 * root id and hands both to the host IProfile under this control's Key.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Profile
{
    public abstract class ProfileTreeViewUserControlBase : ProfileUserControlBase
    {
        #region Protected Methods

        protected abstract List<TaxonomyTree> GetTreeViewData();
        protected abstract long GetTreeViewRootNodeId();

        #endregion

        #region Event Handlers

        protected override void OnLoad(EventArgs e)
        {
            // ProfileData walks up the parent controls and caches the host it finds in HttpContext
            // items.
            IProfile profileData = this.ProfileData;
            if (profileData != null)
            {
                List<TaxonomyTree> treeData = GetTreeViewData();
                profileData.SetTreeViewData(treeData, this.Key);
                long rootNodeId = GetTreeViewRootNodeId();
                profileData.SetTreeViewRootNodeId(rootNodeId, this.Key);
            }
            else
            {
                // The control is being added to a page that is not being used as the "host"
                // for this control.
                //
                throw new System.ApplicationException("Control must be used on page that implements interface Jallavik.Profile.IProfile");
            }

            // The base Load runs only after the host already holds this tab's tree data.
            base.OnLoad(e);
        }

        #endregion
    }
}
