/*
 * Loads the cart's user control and, for callbacks, renders it to an HTML string. On a normal
 * request the control is loaded through the hosting template control and added to the given
 * control collection. On a callback it is loaded into a separate Page without view state, and its
 * direct child inputs are filled from the posted form. SerializeUserControl later executes that
 * page and cuts out the control's markup between two comment markers. Errors in loading, filling
 * or rendering are published through the IPublishEvent instead of being thrown.
 */
using System;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    class UserControlManager
    {
        private bool _isCallback= false;
        private ControlCollection _controls;
        private TemplateControl _templateControl;
        /// <summary>
        /// Comment markers written around the control inside the render form. ExtractString keeps
        /// only the text between them and drops the rest of the page output.
        /// </summary>
        private const string JALLAVIK_RENDER_BLOCK_STARTS = "<!-- JALLAVIK_RENDER_BLOCK_STARTS -->";
        private const string JALLAVIK_RENDER_BLOCK_ENDS = "<!-- JALLAVIK_RENDER_BLOCK_ENDS -->";
        /// <summary>
        /// Set only on the callback path. SerializeUserControl returns an empty string while it is
        /// null.
        /// </summary>
        private Page _pageHolder;
        private ICartUserControl _cartUserControl;
        private IPublishEvent _iPublishEvent;

        private string _userControlUrl = string.Empty;
        private string _clientId = string.Empty;
        private string _uniqueId = string.Empty;

        protected UserControlManager()
        {
        }

        public UserControlManager(string userControlUrl, bool isCallback, string clientId, string uniqueId, ControlCollection controls, TemplateControl templateControl, IPublishEvent iPublishEvent)
        {
            _isCallback = isCallback;
            _userControlUrl = userControlUrl;
            _clientId = clientId;
            _uniqueId = uniqueId;
            _controls = controls;
            _templateControl = templateControl;
            _iPublishEvent = iPublishEvent;

            LoadUserControl();
        }

        public ICartUserControl CartUIControl
        {
            get { return _cartUserControl; }
        }

        /// <summary>
        /// Load the designated user control. If this is the non-callback scenario, add the control to the corresponding controls collection.
        /// </summary>
        protected void LoadUserControl()
        {
            // With no control URL nothing is loaded, and CartUIControl stays null.
            if (string.IsNullOrEmpty(_userControlUrl))
                return;

            try
            {
                if (_isCallback)
                {
                    _pageHolder = new Page();
                    _pageHolder.EnableViewState = false;

                    Control ctl = _pageHolder.LoadControl(_userControlUrl);
                    // The ID is the hosting control's unique ID plus "$ctl00"; "cart1" gives
                    // "cart1$ctl00".
                    ctl.ID = _uniqueId + "$ctl00";
                    InitializeChildControls(ctl);

                    _cartUserControl = ctl as ICartUserControl;
                }
                else
                {
                    Control ctl = _templateControl.LoadControl(_userControlUrl);
                    // If loading yields null or a control that does not implement
                    // ICartUserControl, nothing is added to the collection.
                    if (ctl == null) 
                        return;
                    _cartUserControl = ctl as ICartUserControl;
                    if (_cartUserControl == null)
                        return; ;

                    if (_controls != null)
                    {
                        _controls.Add(ctl);
                    }
                }
            }
            catch (System.Exception ex)
            {
                _iPublishEvent.PublishEvent("lbl error building ui", true, ex, System.Diagnostics.EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Save the current serialized representation of _cartUserControl.
        /// </summary>
        public string SerializeUserControl()
        {
            string markup = string.Empty;
            HtmlForm _renderForm = null;
            StringWriter sw = null;

            if (string.IsNullOrEmpty(_userControlUrl))
                return markup;

            // Only a control loaded on the callback path can be serialized, because only that path
            // creates the holder page.
            if (_pageHolder == null)
                return markup;

            try
            {
                // add the form
                _renderForm = new HtmlForm();
                _renderForm.ID = "_JallavikRenderForm";
                _renderForm.Attributes.Add("runat", "server");

                // The control sits between the two markers inside the form, so the extracted text
                // is exactly its rendered output.
                _renderForm.Controls.Add(new LiteralControl(JALLAVIK_RENDER_BLOCK_STARTS));

                 _renderForm.Controls.Add((Control)_cartUserControl);

                _renderForm.Controls.Add(new LiteralControl(JALLAVIK_RENDER_BLOCK_ENDS)); 

                _pageHolder.Controls.Add(_renderForm);

                // render it
                sw = new StringWriter();

                // Server.Execute runs the holder page and writes its whole output into sw. With
                // preserveForm false, the executed page does not keep the current request's form
                // and query-string collections.
                HttpContext.Current.Server.Execute(_pageHolder, sw, false);

                // If the markers are not found in order, the result is an empty string.
                markup = ExtractString(sw.ToString(), JALLAVIK_RENDER_BLOCK_STARTS, JALLAVIK_RENDER_BLOCK_ENDS).ToString();

            }
            catch (System.Exception ex)
            {
                _iPublishEvent.PublishEvent("lbl error building ui", true, ex, System.Diagnostics.EventLogEntryType.Error);
            }
            finally
            {
                _renderForm = null;
                sw = null;
            }
            return markup;
        }

        /// <summary>
        /// Cycle through the controls in the designated control collection, attempting to load values from the Request.Form collection.
        /// As it is Server.Execute()ed, the control hierarchy won't get it from viewstate, so this is necessary.
        /// </summary>
        /// <param name="control"></param>
        protected void InitializeChildControls(Control control)
        {
            try
            {
                if (control == null)
                    return;

                string value = string.Empty;
                int index = 0;
                string radioSuffix = "$";
                string radioUid = string.Empty;

                // Only direct children are visited, so inputs nested deeper inside other controls
                // are not filled.
                foreach (Control ctl in control.Controls)
                {
                    value = HttpContext.Current.Request.Form[ctl.UniqueID];

                    // Controls with a value posted under their own UniqueID are matched by type.
                    // The radio branches below run only when no such value was posted.
                    if (!string.IsNullOrEmpty(value))
                    {
                        // Check boxes are checked when the posted value is "on" in any case ("ON"
                        // counts) and unchecked for any other value.
                        if (ctl is TextBox)
                        {
                            ((TextBox)ctl).Text = value;
                        }
                        else if (ctl is CheckBox)
                        {
                            ((CheckBox)ctl).Checked = "on" == value.ToLower();
                        }
                        else if (ctl is HtmlInputText)
                        {
                            ((HtmlInputText)ctl).Value = value;
                        }
                        else if (ctl is HtmlInputHidden)
                        {
                            ((HtmlInputHidden)ctl).Value = value;
                        }
                        else if (ctl is HtmlInputCheckBox)
                        {
                            ((HtmlInputCheckBox)ctl).Checked = "on" == value.ToLower();
                        }
                        else if (ctl is DropDownList)
                        {
                            // Selects the first item whose Value equals the posted value. If none
                            // matches, the current selection is left unchanged.
                            DropDownList dropDownList = (DropDownList)ctl;
                            if (dropDownList != null)
                            {
                                index = 0;
                                foreach (ListItem item in dropDownList.Items)
                                {
                                    if (item.Value == value)
                                    {
                                        dropDownList.SelectedIndex = index;
                                        break;
                                    }
                                    ++index;
                                }
                            }
                        }
                        else if (ctl is HtmlSelect)
                        {
                            HtmlSelect htmlSelect = (HtmlSelect)ctl;
                            if (htmlSelect != null)
                            {
                                index = 0;
                                foreach (ListItem item in htmlSelect.Items)
                                {
                                    if (item.Value == value)
                                    {
                                        htmlSelect.SelectedIndex = index;
                                        break;
                                    }
                                    ++index;
                                }
                            }
                        }
                    }
                    else if (ctl is HtmlInputRadioButton)
                    {
                        HtmlInputRadioButton htmlInputRadioButton = (HtmlInputRadioButton)ctl;
                        if (htmlInputRadioButton != null)
                        {
                            // Radio buttons post under their group key: the UniqueID up to and
                            // including its last "$", plus the group name. UniqueID
                            // "cart$ctl00$rbA" with group "ship" gives "cart$ctl00$ship". Without
                            // a "$", the button is skipped.
                            if (htmlInputRadioButton.UniqueID.LastIndexOf(radioSuffix) >= 0 && htmlInputRadioButton.UniqueID.Length > 0)
                            {
                                radioUid = htmlInputRadioButton.UniqueID.Substring(0, htmlInputRadioButton.UniqueID.LastIndexOf(radioSuffix) + radioSuffix.Length) + htmlInputRadioButton.Name;
                                value = HttpContext.Current.Request.Form[radioUid];
                                // The button is checked only when the posted group value equals
                                // its ID, such as "rbA". Otherwise it is unchecked.
                                htmlInputRadioButton.Checked = (!string.IsNullOrEmpty(value) && value == htmlInputRadioButton.ID);
                            }
                        }
                    }

                    else if (ctl is RadioButton)
                    {
                        RadioButton radioButton = (RadioButton)ctl;
                        if (radioButton != null)
                        {
                            if (radioButton.UniqueID.LastIndexOf(radioSuffix) >= 0 && radioButton.UniqueID.Length > 0)
                            {
                                radioUid = radioButton.UniqueID.Substring(0, radioButton.UniqueID.LastIndexOf(radioSuffix) + radioSuffix.Length) + radioButton.GroupName;
                                value = HttpContext.Current.Request.Form[radioUid];
                                radioButton.Checked = (!string.IsNullOrEmpty(value) && value == radioButton.ID);

                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                _iPublishEvent.PublishEvent("lbl error building ui", true, ex, System.Diagnostics.EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Extract the desired part of a string given starting and terminator markers.
        /// </summary>
        /// <param name="inStr"></param>
        /// <param name="startMarker"></param>
        /// <param name="endMarker"></param>
        /// <returns></returns>
        static protected string ExtractString(string inStr, string startMarker, string endMarker)
        {
            // Returns an empty string for null or empty input and for input no longer than the
            // start marker.
            if (string.IsNullOrEmpty(inStr) || inStr.Length <= startMarker.Length)
                return string.Empty;

            // If the start marker is absent, IndexOf gives -1, so startIndex becomes
            // startMarker.Length - 1.
            int startIndex = inStr.IndexOf(startMarker) + startMarker.Length;
            int endIndex = inStr.IndexOf(endMarker);

            // Example: start "[" and end "]" in "a[bc]d" give startIndex 2 and endIndex 4,
            // returning "bc". A missing end marker (-1) or one before the start gives an empty
            // string.
            if (endIndex > startIndex) // should never be ==, but might be <
            {
                return inStr.Substring(startIndex, endIndex - startIndex);
            }
            return string.Empty;
        }

    }
}
