/*
 * Page control whose markup sets how many records each page holds, 50 by default.
 */
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls
{
  using System.Web.UI;
  using Core;

  [Browsable(false)]
  [ParseChildren(true)]
  [ToolboxItem(false)]
  public class CriteriaPaging : Control
  {
    public CriteriaPaging()
    {
      // Matches DefaultValue(50), so the designer treats 50 as unchanged. The setter does no range
      // check, so zero or negative values are stored as given.
      this.recordsPerPage = 50;
    }

    private int recordsPerPage;

    [DefaultValue(50)]
    public int RecordsPerPage 
    {
      get
      {
        return this.recordsPerPage;
      }
      set
      {
        this.recordsPerPage = value;
      }
    }
  }
}
