namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Defines the different types of available pre-built tree-templates.
    /// </summary>
    public enum TreeDefaultTemplate
    {
        /// <summary>
        /// Forces the EkTreeControl to issue the serialized structure expressed as Json. 
        /// Leaving the flags for additional server-side rendering behaviors.
        /// </summary>
        ClientRender,

        /// <summary>
        /// Forces the EkTreeControl to perform server-side processing on the serialized structure expressed as Json.
        /// Overriding all other template behaviors.
        /// </summary>
        ServerRender,//Server-Rendered
        /// <summary>
        /// Third template choice after ClientRender and ServerRender.
        /// </summary>
        DataDump
    }//eon
}//ens
