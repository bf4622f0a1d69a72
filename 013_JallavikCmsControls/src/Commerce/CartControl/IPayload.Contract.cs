namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Return payload.  Two styles:  markup or json.
    /// </summary>
    public enum PayloadType
    {
        /// <summary>
        /// Markup is used when browser supports XSLT.
        /// </summary>
        Markup = 0,

        /// <summary>
        /// Json is used if the server has to do the work for the client due to
        /// client support inadequacy.
        /// </summary>
        Json = 1
    }

    /// <summary>
    /// interface IPayload
    /// 
    /// Exposes:  string whose alias can interchangably hold markup or json.
    /// </summary>
    public interface IPayload
    {
        /// <summary>
        /// Method returns a string which can interchangably hold markup or json.
        /// </summary>
        string Get();
    }
}
