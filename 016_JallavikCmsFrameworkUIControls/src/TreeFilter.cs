/*
 * Tree root id and depth limit that MenuModelSource passes to LoadTree.
 */
namespace Jallavik.Cms.Framework.UI.Controls
{
  public class TreeFilter
  {
    public long Id
    {
      get;
      set;
    }

    public int Depth
    {
      get;
      set;
    }
  }
}
