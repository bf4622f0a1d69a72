using System;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Language select Dropdown based on the <see cref="EkWebControl"/> class
    /// </summary>
    public class LanguageSelect : EkWebControl
    {
        /// <summary>
        /// Sets the wrap tag to DIV
        /// </summary>
        [Browsable(false)
        , Bindable(false)
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public override string WrapTag
        {
            get
            {
                return "div";
            }
        }

        private string _LabelName = "res_lngsel_lbl";
        /// <summary>
        /// Label next to the language select. The default value is set to "res_lngsel_lbl". 
        /// </summary>
        [Bindable(true)
        , Category("Jallavik")
        , TypeConverter(typeof(LocalizablePropTypeConverter))
        , DefaultValue("res_lngsel_lbl")
        , Description("Label next to the language select. The default value is set to \"res_lngsel_lbl\".")
        ]
        public string LabelName
        {
            get
            {
                return _LabelName;
            }
            set
            {
                if (_LabelName != value)
                {
                    // Marked dirty before the change so the next Fill rebuilds the output using
                    // the new label.
                    SetDirty();
                    _LabelName = value;
                    // This refreshes the preview in the designer straight away.
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Determines if the control can fill
        /// </summary>
        public override void Fill()
        {
            if (Dirty)
            {
                // CallBackCheck decides whether output is built during this request.
                if (CallBackCheck())
                {
                    _FillCount++;
                    BuildOutput();
                    SetClean();
                }
            }
        }
        /// <summary>
        /// Used to wrap the control with divs, classnames or wraptags
        /// </summary>
        /// <param name="Html">The output</param>
        /// <returns>Wrapped Html</returns>
        public override string Wrap(string Html)
        {
            return Html;
        }

        /// <summary>
        /// Outputs the control html
        /// </summary>
        /// <param name="writer">HTMLTextWriter</param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                this.Page.VerifyRenderingInServerForm(this);
                bool tempb = false;
                // The text is remembered as empty before Fill, so text that was generated here is
                // cleared after rendering and built again next time, while text set by the page is
                // kept.
                if (Text.Trim() == string.Empty)
                    tempb = true;
                this.Fill();
                if (!Hide)
                    writer.Write(Wrap(Text));
                else
                    writer.Write(DesignTimeParse("LanguageSelect"));
                if (tempb)
                    this.ClearText();
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                if (DesignTime)
                {
                    writer.Write(ErrorNotice);
                    // The full exception text is written into the page only at design time.
                    writer.Write(ex.ToString());
                }
                else
                {
                    _Error = ex.ToString();
                }
            }
        }

        /// <summary>
        /// Builds the Html output of the control
        /// </summary>
        protected override void BuildOutput()
        {
            // Text that is already set takes priority, so the web service is only called when no
            // text exists yet.
            if (Text.Trim() == string.Empty)
            {
                try
                {
                    string TempStr = this.Connection.GetLanguageSelect(LanguageID, LocalizeString(LabelName));
                    // A blank answer from the service falls back to a designer placeholder, so the
                    // control is never rendered empty.
                    if (TempStr.Trim() != string.Empty)
                    {
                        this.Text = TempStr;
                    }
                    else
                    {
                        this.Text = this.DesignTimeParse("Language Select");
                    }
                }
                catch (WsDneException)
                {
                    this.Text = this.DesignTimeParse("Language Select");
                }
                catch (NullReferenceException)
                {
                    this.Text = this.DesignTimeParse("Language Select");
                }
                catch (Exception ex)
                {
                    this.Text = this.DesignTimeParse("Language Select - Error");
                    _Error = ex.ToString();
                }
            }
        }
        /// <summary>
        /// Gets or sets the control's text
        /// </summary>
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
            }
        }

        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public LanguageSelect()
        {
        }
        #endregion Constructors
    }
}
