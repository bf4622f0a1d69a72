namespace Jallavik.Profile
{
    /// <summary>
    /// The distinct colleague designation used by the client-side web control.
    /// 
    /// Note:  Do not change these values.  $jallavik.isColleague().
    /// </summary>
    public enum ColleagueLevel
    {
        /// <summary>
        /// The values are fixed because client script compares them as numbers.
        /// </summary>
        MyProfile = 0,
        NotColleague = 1,
        Colleague = 2,
        SelectedColleague = 3
    }
}
