namespace Jallavik.Cms.Framework.UI
{
    using Jallavik.Cms.Framework.UI.Registration;

    /// <summary>
    /// An empty CSS registration that does nothing.
    /// </summary>
    internal class EmptyCss : Css
    {
        /// <summary>
        /// This is designed to ignore registrations.
        /// </summary>
        /// <param name="control">n/a</param>
        /// <param name="aggregate">n/a</param>
        /// <param name="prepend">n/a</param>
        internal override void Register(System.Web.UI.Control control, bool aggregate, bool prepend)
        {
            ////Ignore the registration.
            return;
        }
    }
}
