/*
 * Base user control for tree templates, linking server-side tree nodes and a client script. OnInit
 * adds seven hidden fields to a placeholder the subclass supplies. On postback, the command,
 * current-node and GetDeSerializedData members read what the client wrote into those fields, and
 * OnPreRender writes the postback event references back out. Node lists travel as JSON through a
 * DataContractJsonSerializer, and GetInitializationScript wraps that JSON in the options passed to
 * the client tree call.
 */
using DataContract = System.Runtime.Serialization.DataContractAttribute;
using KnownType = System.Runtime.Serialization.KnownTypeAttribute;
using DataMember = System.Runtime.Serialization.DataMemberAttribute;
using System.Runtime.Serialization;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using System.Runtime.Serialization.Json;
using System.ComponentModel;
using System.Web.Script.Serialization;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Jallavik.Cms.Framework.UI.Tree;
using TreeNodeCollection = Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    [ToolboxItem(false)]
    public abstract class TreeTemplateBase : UserControl, ITreeTemplate
    {
        private HtmlInputHidden _postbackJsonField;
        private HtmlInputHidden _commandPostBackEventReference;
        private HtmlInputHidden _clickPostBackEventReference;
        private HtmlInputHidden _commandName;
        private HtmlInputHidden _commandArgument;
        private HtmlInputHidden _currentNodeId;
        private HtmlInputHidden _currentNodePath;
        private CssManager _cssManager;
        private JavaScriptSerializer _javaScriptSerializer;
        private TreeNodeCollection _deSerializedData;
        /// <summary>
        /// Must return a non-null placeholder by the time OnInit runs, because every hidden field
        /// is created inside it and CreateHiddenField throws otherwise.
        /// </summary>
        protected abstract PlaceHolder ControlPlaceHolder { get; }

        public TreeTemplateBase()
        {
            RegisterCss = true;
        }

        protected virtual string DefaultCssClass { get; set; }

        /// <summary>
        /// The class attribute falls back to the id, and value is assigned only when given. The
        /// field joins the placeholder before its ID is set, and its UniqueID, which the postback
        /// readers use as the request key, follows from that placement.
        /// </summary>
        protected virtual HtmlInputHidden CreateHiddenField(string id, string className = null, string value = null)
        {
            if (ControlPlaceHolder == null)
            {
                throw new InvalidOperationException("The Tree-Template Must contain a PlaceHolder control!");
            }

            HtmlInputHidden field = new HtmlInputHidden();
            ControlPlaceHolder.Controls.Add(field);

            field.ID = id;
            field.Attributes.Add("class", className ?? id);

            if (value != null)
            {
                field.Value = value;
            }

            return field;
        }

        /// <summary>
        /// Created on first read with MaxJsonLength raised to Int32.MaxValue, because Serialize
        /// throws once the output passes that limit and the options embed the whole tree JSON.
        /// Assigning null makes the next read build a fresh one.
        /// </summary>
        protected virtual JavaScriptSerializer JavaScriptSerializer
        {
            get
            {
                if (_javaScriptSerializer == null) {
                    _javaScriptSerializer = new JavaScriptSerializer();
                    _javaScriptSerializer.MaxJsonLength = Int32.MaxValue;
                }
                return _javaScriptSerializer;
            }
            set
            {
                _javaScriptSerializer = value;
            }
        }

        /// <summary>
        /// base.OnInit runs first. The fields are created during Init so their UniqueIDs exist
        /// before the postback readers need them, and the click reference field starts with
        /// whatever ClickPostBackEventReference holds at this point.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);

            _postbackJsonField = CreateHiddenField("postbackJson", "postbackJsonField");
            _commandPostBackEventReference = CreateHiddenField("commandPostBackEventReference");
            _clickPostBackEventReference = CreateHiddenField("clickPostBackEventReference", "clickPostBackEventReference", ClickPostBackEventReference);
            _currentNodeId = CreateHiddenField("currentNodeId");
            _currentNodePath = CreateHiddenField("currentNodePath");
            _commandName = CreateHiddenField("commandName");
            _commandArgument = CreateHiddenField("commandArgument");
        }

        /// <summary>
        /// Copies both references again so values assigned after Init still reach the page; a
        /// template that is not visible skips this.
        /// </summary>
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);

            if (Visible)
            {
                _commandPostBackEventReference.Value = CommandPostBackEventReference;
                _clickPostBackEventReference.Value = ClickPostBackEventReference;
            }
        }

        public virtual void InstantiateIn(Control container)
        {
            container.Controls.Add(this);
        }

        /// <summary>
        /// Delegates to CssManager, which is built on first access.
        /// </summary>
        public virtual string CssClass
        {
            get { return CssManager.CssClass; }
            set { CssManager.CssClass = value; }
        }

        public virtual string JSON { get; set; }

        public virtual string CommandPostBackEventReference { get; set; }

        public virtual string ClickPostBackEventReference { get; set; }

        /// <summary>
        /// This and the three readers below return null on a first request. On postback they return
        /// the request value posted under the matching field's UniqueID, or null if that value is
        /// absent, and they need OnInit to have created the fields.
        /// </summary>
        public virtual string CommandName
        {
            get
            {
                if (!Page.IsPostBack)
                {
                    return null;
                }

                return Request.Params[_commandName.UniqueID];
            }
        }

        public virtual string CommandArgument
        {
            get
            {
                if (!Page.IsPostBack)
                {
                    return null;
                }

                return Request.Params[_commandArgument.UniqueID];
            }
        }

        public virtual string CurrentNodeId
        {
            get
            {
                if (!Page.IsPostBack)
                {
                    return null;
                }

                return Request.Params[_currentNodeId.UniqueID];
            }
        }

        public virtual string CurrentNodePath
        {
            get
            {
                if (!Page.IsPostBack)
                {
                    return null;
                }

                return Request.Params[_currentNodePath.UniqueID];
            }
        }

        public virtual bool RegisterCss { get; set; }

        public virtual ITreeOptions TreeOptions { get; set; }

        /// <summary>
        /// Writes data as UTF-8 JSON with a serializer declared for List&lt;ITreeNode&gt;;
        /// DeSerializeData also takes its known types from StandardTreeNodeTypes, so one override
        /// there serves both directions.
        /// </summary>
        public virtual string SerializeData(TreeNodeCollection data, bool ajaxCallback)
        {

            string retVal;
            var serializer = new DataContractJsonSerializer(typeof(List<ITreeNode>), StandardTreeNodeTypes());

            using (var ms = new MemoryStream())
            {
                serializer.WriteObject(ms, data);
                retVal = Encoding.UTF8.GetString(ms.ToArray());
            }

            return retVal;
        }

        /// <summary>
        /// Stores the tree JSON in TreeOptions.Data, changing the shared options object, before
        /// serializing it; TreeOptions must already be set.
        /// </summary>
        protected virtual string GetTreeOptionsJson(string treeDataJson)
        {
            TreeOptions.Data = treeDataJson;
            return JavaScriptSerializer.Serialize(TreeOptions);
        }

        /// <summary>
        /// Example: with ClientID "tree1" the script selects "#tree1" and passes the options JSON
        /// to tree(...), then adds a newline, so the rendered element id has to match ClientID.
        /// </summary>
        protected virtual string GetInitializationScript(string treeDataJson)
        {
            return "$jallavik(\"#" + ClientID + "\").tree(" + GetTreeOptionsJson(treeDataJson) + ");" + Environment.NewLine;
        }

        /// <summary>
        /// On a postback with a non-empty postbackJson field, the posted text is copied into JSON
        /// and parsed only once, and later calls return that cached collection. Otherwise each call
        /// returns a new empty collection and nothing is cached.
        /// </summary>
        public virtual TreeNodeCollection GetDeSerializedData()
        {
            if (Page.IsPostBack && !string.IsNullOrEmpty(Page.Request.Form[_postbackJsonField.UniqueID]))
            {
                JSON = Page.Request.Form[_postbackJsonField.UniqueID];
                return _deSerializedData ?? (_deSerializedData = DeSerializeData(JSON));
            }

            return new TreeNodeCollection();
        }
        
        /// <summary>
        /// Null or empty text gives an empty collection. Malformed JSON makes ReadObject throw, and
        /// a result that is not a non-empty List&lt;ITreeNode&gt; also gives an empty collection.
        /// </summary>
        protected virtual TreeNodeCollection DeSerializeData(string json)
        {
            TreeNodeCollection retVal = new TreeNodeCollection();
            if (!string.IsNullOrEmpty(json))
            {
                List<ITreeNode> deserializedList; 
                var serializer = new DataContractJsonSerializer(typeof(List<ITreeNode>), StandardTreeNodeTypes());
                using (var memStream = new MemoryStream(Encoding.UTF8.GetBytes(json)))
                {
                    deserializedList = serializer.ReadObject(memStream) as List<ITreeNode>;
                }
                if (deserializedList != null && deserializedList.Count > 0)
                {
                    retVal.AddRange(deserializedList);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Extra contract types handed to both JSON serializers; an override can add node types so
        /// they round-trip.
        /// </summary>
        protected virtual Type[] StandardTreeNodeTypes()
        {
            return new[]
            {
                typeof(TreeNodeCollection), 
                typeof(List<TreeNode>), 
                typeof(List<ContextMenuTreeNode>), 
                typeof(List<FolderTreeNode>), 
                typeof(List<MenuTreeNode>), 
                typeof(List<TaxonomyTreeNode>)
            };
        }

        /// <summary>
        /// Built once from DefaultCssClass as it reads at first access, so changing DefaultCssClass
        /// later has no effect here.
        /// </summary>
        public virtual CssManager CssManager
        {
            get { return _cssManager ?? (_cssManager = new CssManager(DefaultCssClass)); }
        }

        /// <summary>
        /// Data contract wrapper around a TreeNodeCollection that declares FolderTreeNode and
        /// TreeNodeCollection as known types.
        /// </summary>
        [@DataContract]
        [@KnownType(typeof(FolderTreeNode))]
        [@KnownType(typeof(TreeNodeCollection))]
        public class SerializableTreeNodeCollection
        {
            public TreeNodeCollection Collection { get; set; }
        }
    }
}
