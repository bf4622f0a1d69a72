using System;
using System.Web;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Defines core data structures and methods for payloads
    /// </summary>
    public abstract class BasePayload : IPayload
    {
        #region Data
        
        /// <summary>
        /// IPayload data
        /// </summary>
        protected IPayload _childPayload;

        /// <summary>
        /// json text (serialized client side output data) to be sent to client
        /// </summary>
        protected string _payloadData = string.Empty;
        #endregion

        #region Construction
        /// <summary>
        /// constructor 
        /// </summary>
        protected BasePayload() { }
        #endregion

        #region Helpers

        /// <summary>
        /// Returns the lowercase first character of the payload type name
        /// </summary>
        /// <param name="payloadType">type to be processed (ie. Markup)</param>
        /// <returns>character to represent the type (ie.   m)</returns>
        protected static char GetTypeChar(PayloadType payloadType)
        {
            // Only the first letter is kept, so payload types must start with different letters
            // for the client to tell them apart.
            return char.Parse(payloadType.ToString().Substring(0,1).ToLower());
        }

        /// <summary>
        /// Returns payload data
        /// </summary>
        /// <returns>payload data</returns>
        public string Get()
        {
            // Payloads form a chain built from the last one added back to the first; Get emits the
            // child's data first, so output follows the order in which payloads were added.
            if (_childPayload == null)
            {
                return _payloadData;
            }
            else
            {
                // With a markup payload wrapping a json payload, the result is the json record
                // followed by the markup record.
                return _childPayload.Get() + _payloadData;
            }
        }
        #endregion

    }
    //-------------------- CLASSES -------------------------
    /// <summary>
    /// Json payload, newtanks!
    /// </summary>
    public class JsonPayload: BasePayload
    {
        /// <summary>
        /// Json payload, newtanks!
        /// </summary>
        /// <param name="json">landing string</param>
        /// <param name="nextPayload">chained child payload</param>
        public JsonPayload(string json, IPayload nextPayload)
        {
            //  json payload will how will determine how much data goes in each part of the string
            _payloadData =  GetTypeChar(PayloadType.Json).ToString() + 
                            "0".PadLeft(6,' ') + //mostly padded out
                            json.Length.ToString().PadLeft(6, ' ') +
                            json;
            // Header is the type letter, a 6-wide first length and a 6-wide data length; json has
            // no selector, so its first length is always 0. For "abc" the record is "j     0
            // 3abc".
            _childPayload = nextPayload;
        }
        
    }

    /// <summary>
    /// Markup payload, newtanks!
    /// </summary>
    public class MarkupPayload: BasePayload
    {
        /// <summary>
        /// Markup payload, newtanks!
        /// </summary>
        /// <param name="targetSelector">css selector</param>
        /// <param name="markup">landing string</param>
        /// <param name="nextPayload">chained child payload</param>
        public MarkupPayload(string targetSelector, string markup, IPayload nextPayload)
        {
            //  markup payload will how will determine how much data goes in each part of the string
            _payloadData =  GetTypeChar(PayloadType.Markup).ToString() + 
                            targetSelector.Length.ToString().PadLeft(6, ' ') + 
                            markup.Length.ToString().PadLeft(6, ' ') + 
                            targetSelector +
                            markup;
            // For selector "#c" and markup "<b/>" the record is "m     2     4#c<b/>". Lengths
            // over six digits would widen the header and shift the fields that follow.
            _childPayload = nextPayload;
        }
        
    }
}
