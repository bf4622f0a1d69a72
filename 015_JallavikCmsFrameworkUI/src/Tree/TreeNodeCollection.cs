/*
 * Serializable list of ITreeNode items that adds no members of its own.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Tree
{
	[Serializable]
	public class TreeNodeCollection : List<ITreeNode>
    {

    }
}
