namespace Jallavik.Cms.CampaignManagement
{
    public enum CTAVersion
    {
        /// <summary>
        /// The only version, and the default for GetRawHtml.
        /// </summary>
        Version1 = 1,

        /// <summary>
        /// No version given by the caller (the framework manager's default), which leaves the choice
        /// to the service: the first version, the only one there is.
        /// </summary>
        NotSet = Version1,

        /// <summary>
        /// The first version, under the name the embed manager and its web API URL (version=1) use.
        /// </summary>
        One = Version1,

        /// <summary>
        /// The newest version there is: the first.
        /// </summary>
        Latest = Version1,

        /// <summary>
        /// The behaviour call-to-action rendering had before versions were named: the first version.
        /// </summary>
        ExistingBeahviour = Version1
    }
}
