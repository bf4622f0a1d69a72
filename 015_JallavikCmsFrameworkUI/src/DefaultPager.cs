/*
 * A pager whose private SetPage raises PageChanged with a new default PageInfo, and only when a
 * handler is subscribed.
 */
namespace Jallavik.Cms.Framework.UI
{
    public class DefaultPager : IPager
    {
        void SetPage ()
        {
            if (PageChanged != null)
            {
                PageChanged (new PageInfo());
            }
        }

        public event PageChangedHandler PageChanged;
         

        public void SetPageInfo (PageInfo pageInfo)
        {
             
        }
    }

}
