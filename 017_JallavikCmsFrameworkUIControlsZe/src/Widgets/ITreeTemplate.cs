using System.Web.UI;

using Jallavik.Cms.Framework.UI.Tree;
using CommandEventArgs = System.Web.UI.WebControls.CommandEventArgs;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// A template that renders the tree and carries its postback commands.
    /// </summary>
    public interface ITreeTemplate : ITemplate
    {
        /// <summary>
        /// CSS class applied to the template's output.
        /// </summary>
        string CssClass { get; set; }
        /// <summary>
        /// The name of the function script that should be called in response to the anchor selection command
        /// </summary>
        string CommandPostBackEventReference { get; set; }

        /// <summary>
        /// Script reference used to post back a click event.
        /// </summary>
        string ClickPostBackEventReference { get; set; }

        /// <summary>
        /// The command name may be used to distinguish between actions performed on a item within the tree-template
        /// </summary>
        string CommandName { get; }

        /// <summary>
        /// The command-argument may be used to convey the id of the tree item on which the action was cast
        /// </summary>
        string CommandArgument { get; }

        /// <summary>
        /// The current command
        /// </summary>
        string CurrentNodeId { get; }
        /// <summary>
        /// Path of the node a command acted on.
        /// </summary>
        string CurrentNodePath { get; }

        /// <summary>
        /// Whether the template registers its own stylesheet.
        /// </summary>
        bool RegisterCss { get; set; }

        /// <summary>
        /// Serializes a flat list of ajaxified nodes represented by TreeNodes 
        /// into a Json structure to use as initial content to the parent EkTree
        /// The structure will include information related to pagination
        /// </summary>
        /// <param name="data"></param>
        /// <param name="ajaxCallback"></param>
        /// <returns></returns>
        string SerializeData(TreeNodeCollection data, bool ajaxCallback);

        /// <summary>
        /// Is any Query String arguments that have been submitted to the TreeTemplate servlet de-serialized back into a flat list of ajaxified TreeNodes.
        /// </summary>
        /// <returns></returns>
        TreeNodeCollection GetDeSerializedData();

        /// <summary>
        /// Options passed to the client tree.
        /// </summary>
        ITreeOptions TreeOptions { get; set; }
    }//eon
}//ens
