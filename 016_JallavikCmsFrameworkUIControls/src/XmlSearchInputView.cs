/*
 * XML search input control that registers with an XmlSearchController it does not create. On the
 * first request it asks the controller for the indexed fields of the configured XmlConfigId.
 */
using System.ComponentModel;
using System.Web.UI;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class XmlSearchInputView : BaseSearchView<XmlSearchController>
    {
        /// <summary>
        /// Starts at 0; set from markup or the designer.
        /// </summary>
        private long _XmlConfigId;

        [Category("Jallavik"), Bindable(true)]
        [DefaultValue(0)]
        [Description("ID of the Smart Form whose indexed fields will appear on the search screen.")]
        public long XmlConfigId
        {
            get
            {
                return _XmlConfigId;
            }
            set
            {
                _XmlConfigId = value;
            }
        }

        protected override IBindableTemplate LoadTemplate()
        {
			ITemplateService templateService = ViewFactory.CreateTemplateService();
				return templateService.LoadDefaultTemplate(this,"XmlSearchInputView");

        }

        protected override void Initialize()
        {
            Controller.AddView(this);

            if (Page.IsPostBack == false)
            {
                // When no XmlConfigId is set, this requests the fields for ID 0.
                Controller.GetXmlFields(XmlConfigId);
            }
        }
    }
}
