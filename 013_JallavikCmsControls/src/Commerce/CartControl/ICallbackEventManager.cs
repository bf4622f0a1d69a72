namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Output mode used when building the return payload.
    /// </summary>
    public enum OutputMode
    {
        /// <summary>
        /// Script and markup App master page and Content region.
        /// </summary>
        buildUI = 1,

        /// <summary>
        /// Cart only.
        /// </summary>
        buildCartFragment = 2,

        /// <summary>
        /// Saved cart only.
        /// </summary>
        buildSavedCartFragment = 3
    }

    /// <summary>
    /// I_callbackEventManager interface.
    /// 
    /// Methods and properties needed by webforms to bubble Page_CallbackEvent
    /// up to specialized code that speaks the Cart Quote control's little language.
    /// Cart Quote Callback Event Manager speaks a cut-rate markup language for
    /// replacing content in the DOM.
    /// </summary>
    public interface ICallbackEventManager
    {
        /// <summary>
        /// In the variation of Cart Callback Event Manager->Payload return,
        /// build UI returns markup for the Content region plus script which
        /// connects the contextual menu with the Cart.  Other modes are for
        /// a smaller payload and script use cases.
        /// </summary>
        /// <param name="mode"></param>
        void BuildOutput(OutputMode mode);

        /// <summary>
        /// The ClientID of the backing control is also the rendering point
        /// for client script.  This ClientID is both a return value for client
        /// code.  But, also, the unique key by events are routed.
        /// </summary>
        string ClientID { get; }

        /// <summary>
        /// Markup serves as either a return payload or a return payload fragment
        /// for insertion into the DOM.
        /// </summary>
        string Markup { get; }

        /// <summary>
        /// A markup layout segment is a collection of parts which use (among others)
        /// key:value pairs in &lt;markupString/> and &lt;source />.
        /// 
        /// Each of these array items may have three key-value pairs.  'source' is the name of an
        /// XML element within the data layer.  Each 'source' will be enclosed in marker elements which are
        /// 'markupstring' and 'client'.  Markup string designates the replacement placeholder within DOM.  Client
        /// designates the client target within the DOM.
        /// 
        /// &lt;markupString>first&lt;/markupString>
        /// &lt;source>XslParent/items/group[ @id = &apos;first&apos;]&lt;/source>
        /// 
        /// In cases, <markupString /> contains the XPath options for XslParent' to key off a specific node.
        /// 
        /// &lt;markupString>second&lt;/markupString>
        /// &lt;source>XslParent/items/group[ @id = &apos;second&apos;]&lt;/source>
        /// 
        /// If 'source' returns more than one result, a client loop is created to act on each 'source' style.
        /// So, in the case of fragment, each result will be placed inside the 'markupString' fragment for proper
        /// nesting.
        /// 
        /// &lt;markupString>second&lt;/markupString>  /*an array, again*/
        /// &lt;client>$(&apos;#ekContent&apos;)&lt;/client>  /*implicit loop*/
        /// </summary>
        /// <param name="targetSelector">kvp-a markup target in widget or portion of DOM for Cart altering activity</param>
        /// <param name="markup">kvp-pre-formatted marks suitable to replace the above client indicator</param>
        void AddMarkup(string targetSelector, string markup);

        /// <summary>
        /// A JSON array is an alternative to pairs of client script elements and markup.  Each
        /// JSON element is intended to supply:
        /// 
        /// "client:"&quot;client script selector&quot;
        /// "markupString:"&quot;valid JSON&quot;
        /// </summary>
        /// <param name="json"></param>
        void AddJson(string json);

        /// <summary>
        /// Coupons or activities thereupon may not be supported, they may be enabled by administrative
        /// directive, in which case, this attribute is false or true respectively.
        /// </summary>
        bool EnableCoupons { get; }

        /// <summary>
        /// Images can be enabled on base of attribute and/or
        /// site-wide setting.
        /// </summary>
        bool EnableImages { get; }

        /// <summary>
        /// Execute the rapid-replay opcode when the client lacks XSLT support.
        /// </summary>
        /// <param name="opcode"></param>
        void Retrigger(string opcode);
    }
}
