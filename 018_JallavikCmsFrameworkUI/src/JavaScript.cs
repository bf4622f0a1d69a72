namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    ///     Provides logic for registering javascript.
    /// </summary>
    public class JavaScript : JavaScriptResolver
    {
        /// <summary>
        /// Registers a JavaScript resource.    
        /// </summary>
        /// <param name="control">The control to which to register the resource.</param>
        /// <param name="path">The path to the JavaScript resource file.</param>
        /// <param name="aggregate">Whether to aggregate (i.e., combine scripts).</param>
        public static void Register(
            System.Web.UI.Control control,
            string path,
            bool aggregate = true)
        {
            try
            {
                // This always registers with prepend set to false and logs every
                // RegistrationException, whatever its level.
                new JavaScript() { Path = path }.Register(control, aggregate, false);
            }
            catch (Jallavik.Cms.Framework.UI.Registration.RegistrationException ex)
            {
                JavaScript.Log(ex);
            }
        }
        
        /// <summary>
        /// Registers the file in the page header. This operation aggregates and does not prepend.
        /// </summary>
        /// <param name="control">The control with which to register the file.</param>
        public override void Register(System.Web.UI.Control control)
        {
            try
            {
                // Aggregation is forced on here; the two-argument overload lets the caller choose.
                this.Register(control, true, false);
            }
            catch (Jallavik.Cms.Framework.UI.Registration.RegistrationException ex)
            {
                JavaScript.Log(ex);
            }
        }

        /// <summary>
        ///     Registers the file with a control, specifying whether to aggregate.
        /// </summary>
        /// <param name="control">The control with which to register the file.</param>
        /// <param name="aggregate">Specifies whether to aggregate the file.</param>
        public override void Register(System.Web.UI.Control control, bool aggregate = true)
        {
            try
            {
                this.Register(control, aggregate, false);
            }
            catch (Jallavik.Cms.Framework.UI.Registration.RegistrationException ex)
            {
                JavaScript.Log(ex);
            }
        }

        /// <summary>
        /// Logs an exception.
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        public static void Log(Jallavik.Cms.Framework.UI.Registration.RegistrationException exception)
        {
            Jallavik.Cms.Framework.UI.ILogService service = Jallavik.Cms.Framework.UI.RegistrationFactory.CreateLogService();
            // As with CSS, exceptions that are neither Error nor Warning level are silently not
            // logged.
            switch (exception.LogLevel) 
            {
                case Jallavik.Cms.Framework.UI.Registration.RegistrationException.Level.Error:
                    service.WriteError(exception.Message);
                    break;

                case Jallavik.Cms.Framework.UI.Registration.RegistrationException.Level.Warning:
                    service.WriteWarning(exception.Message);
                    break;
            }
        }
    }
}
