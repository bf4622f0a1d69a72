/*
 * Profile control contract that raises a profile request event and user or group selection events.
 * It accepts taxonomy tree data and a root node id, each tagged with a string key. It also reports
 * status and exposes a friends search path and a lock flag.
 */
using System;
using System.Collections.Generic;
using System.Web.UI.WebControls;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Profile
{
    public interface IProfile
    {
        event EventHandler ProfileRequest;
        event EventHandler<OnSelectedUserArgs> SelectedUserControl;
        event EventHandler<OnSelectedGroupArgs> SelectedGroupControl;
        void SetTreeViewData(List<TaxonomyTree> treeViewData, string key);
        void SetTreeViewRootNodeId(long treeViewRootNodeId, string key);
        void SetStatus(string status);

        int GetControlIndex(string key);

        string FriendsSearchPath { get;set; }

        void SetCookieByForce();

        void SetClientDataByForce();

        bool IsProfileLocked { get; }
    }
}
