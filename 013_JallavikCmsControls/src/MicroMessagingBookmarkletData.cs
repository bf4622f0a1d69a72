using System.ComponentModel;
using System.Web.UI;
namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Internal container to store bookmarklet data
    /// </summary>
    [ToolboxItem(false)]
    public class MicroMessagingBookmarkletData: System.Web.UI.Control, INamingContainer
    {
    
        /// <summary>
        /// Stored in plain fields, not ViewState, so these values are not round-tripped through the
        /// page; the creating code must supply them again on each request.
        /// </summary>
        private string MicroMessagingBookmarkletCode;
        private string MicroMessagingBookmarkletInstructionsPart1;
        private string MicroMessagingBookmarkletInstructionsPart2;

        /// <summary>
        /// Internal constructor: only code in this assembly can build the container, and the three
        /// values never change after construction. Null arguments are stored as given and returned
        /// by the getters.
        /// </summary>
        internal MicroMessagingBookmarkletData(string bookmarkletCode, string instructionsPart1, string instructionsPart2)
        {
           MicroMessagingBookmarkletCode = bookmarkletCode;
           MicroMessagingBookmarkletInstructionsPart1 = instructionsPart1;
           MicroMessagingBookmarkletInstructionsPart2 = instructionsPart2;
        }
        /// <summary>
        /// bookmarklet to be shared via another site.
        /// </summary>
        public string BookmarkletCode
        {
            // Read-only; no setter exists, so templates can only read the value.
            get
            {
                return MicroMessagingBookmarkletCode;
            }
        }
        /// <summary>
        /// instructions to access the bookmarklet. Generally used in conjunction with a link.
        /// </summary>
        public string InstructionsPart1
        {
            get
            {
                return MicroMessagingBookmarkletInstructionsPart1;
            }
        }
        /// <summary>
        /// add'l instructions to access the bookmarklet. Generally used in conjunction with a link.
        /// </summary>
        public string InstructionsPart2
        {
            get
            {
                return MicroMessagingBookmarkletInstructionsPart2;
            }
        }
        
    }
}
