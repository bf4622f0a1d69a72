/*
 * Declares the contract for a form field with a settable label and name, and a read-only type
 * string.
 */
using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Jallavik.Cms.Content;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Organization;

namespace Jallavik.Cms.PageBuilder
{
    public interface IField
    {
        string Label { get; set; }
        string Name { get; set; }
        string Type { get; }
    }
}
