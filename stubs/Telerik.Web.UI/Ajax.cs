// Stand-in for the AJAX manager and loading panel of the Telerik.Web.UI control suite (no package
// registry serves it): the manager only records which control updates which; nothing is sent by
// AJAX, so pages post back whole. The loading panel renders nothing.
namespace Telerik.Web.UI
{
    using System.Collections.Generic;
    using System.Web.UI;

    public class RadAjaxLoadingPanel : Control
    {
    }

    public class AjaxSetting
    {
        public Control Initiator { get; set; }
        public Control Updated { get; set; }
        public RadAjaxLoadingPanel LoadingPanel { get; set; }
    }

    public class AjaxSettingsCollection : List<AjaxSetting>
    {
        public void AddAjaxSetting(Control ajaxifiedControl, Control updatedControl, RadAjaxLoadingPanel loadingPanel)
        {
            Add(new AjaxSetting { Initiator = ajaxifiedControl, Updated = updatedControl, LoadingPanel = loadingPanel });
        }
    }

    public class RadAjaxManager : Control
    {
        public AjaxSettingsCollection AjaxSettings { get; } = new AjaxSettingsCollection();
    }
}
