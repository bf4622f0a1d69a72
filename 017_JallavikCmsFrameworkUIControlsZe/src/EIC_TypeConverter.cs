/*
 * Fixes ControlType to "ContentListSummary" and ModelType to postControl, writing each value into
 * the base's field whenever it is read.
 */
using Jallavik.Cms.Framework.UI.Configuration;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    internal class EIC_TypeConverter : DesignTypeConverter
    {
        public override string ControlType
        {
            get
            {
                m_ControlType = "ContentListSummary";
                return m_ControlType;

            }
        }
        public override DesignTypeConverter.ControlTypes ModelType
        {
            get
            {
                m_ModelType = ControlTypes.postControl;
                return m_ModelType;
            }
        }
    }
}
