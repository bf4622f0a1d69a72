/*
 * Single or multiple choice; ChoiceField replaces the zero default, Multiple, with Single.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	public enum SelectMode
    {
        Multiple,
        Single
    }
}
