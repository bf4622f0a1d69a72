namespace Jallavik.Cms.Controls.JallavikUserControl
{
    /// <summary>
    /// `I_jallavikUsercControl` identifies the contract needed by the Jallavik framework for
    /// Jallavik developed user controls having data level dependencies.  
    /// 
    /// <see cref="JallavikUserControl"/>
    /// Note:  this is implied, not otherwise needed.
    /// 
    /// <see cref="JallavikControl"/>
    /// </summary>
    public interface IJallavikUserControl
    {
        /// <summary>
        /// Reference to host calling context.
        /// </summary>
        object HostContext
        {
            // Typed as object, so callers must cast it to the host type they expect.
            get;set;
        }
    }
}
