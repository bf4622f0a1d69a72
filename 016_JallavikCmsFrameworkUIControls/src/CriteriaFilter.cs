/*
 * Page controls that describe filter criteria in markup. CriteriaFilter<T> holds a field of type
 * T, an operator and a string value. Three subclasses fix T to the content, taxonomy and
 * collection property types. ContentMetadataFilter names its target by TypeName and TypeId and is
 * not a Control.
 */
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls;

namespace Jallavik.Cms.Framework.UI.Controls
{
  using System.Linq.Expressions;
  using Jallavik.Cms.Common;
  using Jallavik.Cms.Content;
  using Jallavik.Cms.Framework.UI.Controls.Core;
  using System.Web.UI;

  /// <summary>
  /// ParseChildren(true) makes the parser read inner markup as property settings rather than as
  /// child controls.
  /// </summary>
  [ToolboxItem(false)]
  [Browsable(false)]
  [ParseChildren(true)]
  public class CriteriaFilter<T> : System.Web.UI.Control, ICriteriaFilter<T>
  {
    public T Field { get; set; }

    public CriteriaFilterOperator Operator { get; set; }

    public string Value { get; set; }
  }

  [ParseChildren(true)]
  [Browsable(false)]
  [ToolboxItem(false)]
  public class ContentFilter : CriteriaFilter<ContentProperty>
  {
  }

  [Browsable(false)]
  [ParseChildren(true)]
  [ToolboxItem(false)]
  public class ContentTaxonomyFilter : CriteriaFilter<ContentTaxonomyProperty>
  {
  }

  [Browsable(false)]
  [ToolboxItem(false)]
  [ParseChildren(true)]
  public class ContentCollectionFilter : CriteriaFilter<ContentCollectionProperty>
  {
  }

  /// <summary>
  /// This filter implements IContentMetadataFilter directly rather than deriving from
  /// CriteriaFilter&lt;T&gt;.
  /// </summary>
  [ToolboxItem(false)]
  [Browsable(false)]
  [ParseChildren(true)]
  public class ContentMetadataFilter : IContentMetadataFilter
  {
    public string TypeName { get; set; }

    public long TypeId { get; set; }

    public CriteriaFilterOperator Operator { get; set; }

    public string Value { get; set; }
  }
}
