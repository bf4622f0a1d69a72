/*
 * Builds small XML strings from an in-memory tree. XmlHelper owns a root XmlHelperNode whose
 * XmlHelperNodeList holds its children. AddNode with only a name adds a container node and returns
 * its list so more nodes can be nested under it, while the value overloads add text leaves.
 * ToString walks the tree recursively through SerializeHelper, writing each node as an open tag,
 * its children or text, and a close tag, with no whitespace between elements and with names and
 * values appended exactly as given. Test_XmlHelper builds a sample tree and compares the output
 * with a fixed string.
 */
namespace Jallavik.Cms.Controls.Support
{
    using System.Text;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;

    /// <summary>
    /// The private constructor builds a root with two leaves and a users list of two user nodes,
    /// then sets TestResult to true only if serialization matches the expected string exactly.
    /// </summary>
    class Test_XmlHelper
    {
        public bool TestResult = false;

        private Test_XmlHelper() {
            XmlHelper xh = new XmlHelper("root");
            xh.AddNode("status", "normal");
            xh.AddNode("message", "hi there!");

            XmlHelperNodeList users = xh.AddNode("users");
            XmlHelperNodeList u1 = users.AddNode("user");
            u1.AddNode("id", "1");
            u1.AddNode("name", "joe");

            XmlHelperNodeList u2 = users.AddNode("user");
            u2.AddNode("id", "2");
            u2.AddNode("name", "jane");

            string x = xh.ToString();

            // The expected string shows children serialized in insertion order, with each nested
            // list closing after its last child.
            TestResult = x == "<root><status>normal</status><message>hi there!</message><users><user><id>1</id><name>joe</name></user><user><id>2</id><name>jane</name></user></users></root>";
        }
    }

    class XmlHelper
    {
        /// <summary>
        /// Both constructors give the root a node list, so the AddNode methods can always append to
        /// its Nodes.
        /// </summary>
        protected XmlHelperNode _rootNode;

        public XmlHelper() {
            _rootNode = new XmlHelperNode("root", new XmlHelperNodeList());
        }

        public XmlHelper(string nodeName) {
            _rootNode = new XmlHelperNode(nodeName, new XmlHelperNodeList());
        }

        /// <summary>
        /// An empty name adds nothing and returns null, so callers nesting under the result must
        /// check it; a null name throws on Length.
        /// </summary>
        public XmlHelperNodeList AddNode(string nodeName) {
            XmlHelperNodeList xhnl = null;

            if (nodeName.Length > 0) {
                xhnl = new XmlHelperNodeList();
                this._rootNode.GetNodeList.Nodes.Add(new XmlHelperNode(nodeName, xhnl));
            }

            return xhnl;
        }

        /// <summary>
        /// Adds a text leaf under the root; as with every AddNode here, an empty name is ignored
        /// without error.
        /// </summary>
        public void AddNode(string nodeName, string nodeValue) {
            if (nodeName.Length > 0) {
                this._rootNode.GetNodeList.Nodes.Add(new XmlHelperNode(nodeName, nodeValue));
            }
        }

        public void AddNode(string nodeName, int nodeValue) {
            if (nodeName.Length > 0) {
                this._rootNode.GetNodeList.Nodes.Add(new XmlHelperNode(nodeName, nodeValue.ToString()));
            }
        }

        public void AddNode(string nodeName, long nodeValue) {
            if (nodeName.Length > 0) {
                this._rootNode.GetNodeList.Nodes.Add(new XmlHelperNode(nodeName, nodeValue.ToString()));
            }
        }

        public override string ToString() {
            return Serialize();
        }

        /// <summary>
        /// Serializes only the root's children, without the root tags; for the sample in
        /// Test_XmlHelper the output would start with &lt;status&gt;normal&lt;/status&gt; rather
        /// than &lt;root&gt;.
        /// </summary>
        public string RootContentsToString() {
            StringBuilder sbSerialized = new StringBuilder();

            if (null != _rootNode) {
                XmlHelperNodeList nodeList = _rootNode.GetNodeList;

                if (null != nodeList) {
                    List<XmlHelperNode> xhNodeList = _rootNode.GetNodeList.Nodes;

                    if (null != xhNodeList) {
                        foreach (XmlHelperNode xhn in xhNodeList) {
                            sbSerialized.Append(SerializeHelper(xhn));
                        }
                    }
                } else {
                    sbSerialized.Append(_rootNode.GetNodeValue);
                }
            }

            return sbSerialized.ToString();
        }

        #region protected

        protected string Serialize() {
            return SerializeHelper(_rootNode);
        }

        /// <summary>
        /// A null node, or one with a null or empty name, yields an empty string, which drops its
        /// children as well. A node with a list writes its children even when there are none,
        /// giving for example &lt;users&gt;&lt;/users&gt;, and a node without a list writes its
        /// text value instead.
        /// </summary>
        protected string SerializeHelper(XmlHelperNode xhNode) {
            StringBuilder sbSerialized = null;

            sbSerialized = new StringBuilder();

            if (null != xhNode) {
                string nName = xhNode.GetNodeName;

                if ((null != nName) && (nName.Length > 0)) {
                    sbSerialized.Append("<" + nName + ">");

                    XmlHelperNodeList nodeList = xhNode.GetNodeList;

                    if (null != nodeList) {
                        List<XmlHelperNode> xhNodeList = xhNode.GetNodeList.Nodes;

                        if (null != xhNodeList) {
                            foreach (XmlHelperNode xhn in xhNodeList) {
                                sbSerialized.Append(SerializeHelper(xhn));
                            }
                        }
                    } else {
                        sbSerialized.Append(xhNode.GetNodeValue);
                    }

                    sbSerialized.Append("</" + nName + ">");
                }
            }

            return sbSerialized.ToString();
        }

        #endregion
    }

    class XmlHelperNode
    {
        /// <summary>
        /// A node is a container when _nodeList is set and a text leaf otherwise; the name-only
        /// constructor leaves the text empty, so it serializes as an empty element such as
        /// &lt;name&gt;&lt;/name&gt;.
        /// </summary>
        protected string _nodeName = string.Empty;
        protected string _textNodeValue = string.Empty;
        protected XmlHelperNodeList _nodeList;

        protected XmlHelperNode() {
        }

        public XmlHelperNode(string nodeName) {
            _nodeName = nodeName;
        }

        public XmlHelperNode(string nodeName, string nodeValue) {
            _nodeName = nodeName;
            _textNodeValue = nodeValue;
        }

        public XmlHelperNode(string nodeName, XmlHelperNodeList nodeList) {
            _nodeName = nodeName;
            _nodeList = nodeList;
        }

        public string GetNodeName {
            get { return _nodeName; }
        }

        public string GetNodeValue {
            get { return _textNodeValue; }
        }

        public XmlHelperNodeList GetNodeList {
            get { return _nodeList; }
        }
    }

    /// <summary>
    /// Child collection of a container node. Nodes exposes the live list, and the AddNode overloads
    /// mirror XmlHelper's but append to this list, which is how deeper levels are built.
    /// </summary>
    class XmlHelperNodeList
    {
        protected List<XmlHelperNode> _nodes;

        public XmlHelperNodeList() {
            _nodes = new List<XmlHelperNode>();
        }

        public List<XmlHelperNode> Nodes {
            get { return _nodes; }
        }

        public XmlHelperNodeList AddNode(string nodeName) {
            XmlHelperNodeList xhnl = null;

            if (nodeName.Length > 0) {
                xhnl = new XmlHelperNodeList();
                this._nodes.Add(new XmlHelperNode(nodeName, xhnl));
            }

            return xhnl;
        }

        public void AddNode(string nodeName, string nodeValue) {
            if (nodeName.Length > 0) {
                this._nodes.Add(new XmlHelperNode(nodeName, nodeValue));
            }
        }

        public void AddNode(string nodeName, int nodeValue) {
            if (nodeName.Length > 0) {
                this._nodes.Add(new XmlHelperNode(nodeName, nodeValue.ToString()));
            }
        }

        public void AddNode(string nodeName, long nodeValue) {
            if (nodeName.Length > 0) {
                this._nodes.Add(new XmlHelperNode(nodeName, nodeValue.ToString()));
            }
        }
    }
}
