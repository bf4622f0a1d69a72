/*
 * Nullable, so a missing count stays null instead of zero.
 */
#region modules


#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    #region using

    #endregion

    public class CountModel
    {
        public int? count { get; set; }
    }
}
