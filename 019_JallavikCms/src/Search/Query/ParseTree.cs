using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Search.Query
{
    /// <summary>
    /// An acyclic, rooted tree, used as an abstract syntax tree for code.
    /// </summary>
    [Serializable]
    public class ParseTree
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ParseTree"/> class.
        /// </summary>
        public ParseTree()
        {
            // Children always starts as an empty list and has a private setter, so the list can be
            // changed but never replaced or null.
            this.Children = new List<ParseTree>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParseTree"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        public ParseTree(String value)
            : this()
        {
            this.Value = value;
        }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <value>The value.</value>
        public String Value { get; set; }


        /// <summary>
        /// Gets the children.
        /// </summary>
        /// <value>The children.</value>
        public List<ParseTree> Children { get; private set; }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String"/> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // Renders a tree as "[value]", or with children as "[value, ([a],[b])]"; recursion
            // depth follows tree depth, so a very deep tree can overflow the stack.
            return "[" + this.Value + ((this.Children.Count > 0) ? (", (" + String.Join(",", this.Children.ConvertAll<String>(p =>
            {
                return p.ToString();
            }).ToArray()) + ")]") : "]");
        }
    }
}
