#region Using Directives

using System;
using System.Diagnostics;
using System.IO;
using System.Xml;

using Jallavik;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls.Commerce.CartControl;

#endregion

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Base class for displaying XML output.
    /// </summary>
    internal class SavedCartXml
    {
        /// <summary>
        /// Control which may have child controls which call this child class.
        /// </summary>
        private ICartControl _icv;

        /// <summary>
        /// Model backing control has all data and actions which are needed
        /// to implement the use cases.
        /// </summary>
        private ICartModel _icm;

        /// <summary>
        /// Used to publish errors as they are handled.
        /// </summary>
        private IPublishEvent _iPublishEvent;

        /// <summary>
        /// Do not use this constructor.
        /// </summary>
        private SavedCartXml()
        {
        }

        /// <summary>
        /// Two param constructor.
        /// </summary>
        /// <param name="icm"></param>
        /// <param name="icv"></param>
        public SavedCartXml(ICartModel icm, ICartControl icv)
        {
            _icm = icm;
            _icv = icv;
            // The control must also implement IPublishEvent or construction throws an invalid
            // cast.
            _iPublishEvent = (IPublishEvent)icv;
        }

        /// <summary>
        /// Append to an xml stream.
        /// </summary>
        /// <param name="xtw"></param>
        public void AddXml(XmlTextWriter xtw)
        {
            StringWriter sw = new StringWriter();
            XmlTextWriter xtwOut = new XmlTextWriter(sw);

            xtw.WriteStartElement("savedCarts");

            try
            {
                bool oddRow = false;

                foreach (ISavedCart iscCart in _icm.SavedCarts)
                {
                    // LastUpdated is parsed with DateTime.Parse, which throws on unparsable text;
                    // the catch then drops every saved cart.
                    string dateOut = EkFunctions.ConvertDateTimeUtcToClient(DateTime.Parse(iscCart.LastUpdated), ((CommonApiBase)CommonApi.Current).RequestInformationRef.UserTimeZone).ToString();

                    xtwOut.WriteStartElement("savedCart");

                    // Unnamed carts get a localized placeholder so the row is never blank.
                    xtwOut.WriteElementString("name", (iscCart.Name.Length > 0) ? iscCart.Name : _icv.GetMessage("lbl no name in parenthesis"));
                    xtwOut.WriteElementString("id", iscCart.Id.ToString());
                    // The created and modified dates both carry the same last-updated value.
                    xtwOut.WriteElementString("dateCreated", dateOut);
                    xtwOut.WriteElementString("dateModified", dateOut);
                    // An ID of zero never matches, so no row is selected when there is no active
                    // cart.
                    xtwOut.WriteElementString("isSelected", ((_icm.Id != 0) && (_icm.Id == iscCart.Id)).ToString().ToLower());
                    xtwOut.WriteElementString("oddRow", (oddRow = !oddRow).ToString().ToLower());
                    xtwOut.WriteElementString("itemCount", iscCart.Count.ToString());
                    xtwOut.WriteElementString("subTotal", iscCart.Subtotal);

                    xtwOut.WriteEndElement();
                }

                // The empty flag comes from the list count, not from the loop.
                xtwOut.WriteElementString("empty", (_icm.SavedCarts.Count == 0).ToString().ToLower());

                xtw.WriteRaw(sw.ToString());
            }
            catch (Exception ex)
            {
                _iPublishEvent.PublishEvent(
                    "lbl error building ui",
                    true,
                    ex,
                    EventLogEntryType.Error
                );
            }
            finally
            {
                sw = null;
                xtwOut = null;
            }

            xtw.WriteEndElement();
        }
    }
}
