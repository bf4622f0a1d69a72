using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// In addition to the ITreeControl members, this interface 
    /// adds members to hold on to a flat list of all the elements 
    /// in the tree as well as dictionaries for look-ups 
    /// Frequent use of this interface can slow down the performance 
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public interface IGenericTreeControl<T> : ITreeControl where T : class, ITreeNode, new()
    {
        /// <summary>
        /// Flat copy of every tree node, kept alongside the tree itself.
        /// </summary>
        IList<T> ItemsFlatList { get; set; }

        /// <summary>
        /// Lookup of nodes by a string key.
        /// </summary>
        Dictionary<String, T> ItemsLookupTable { get; set; }

        /// <summary>
        /// Lookup of nodes by their path string.
        /// </summary>
        Dictionary<String, T> ItemsPathLookupTable { get; set; }
    }
}
