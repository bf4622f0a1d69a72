namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// The imaginary roots under the site that the DAV handler answers for. Links to documents
    /// look like "/site/ekdavroot_{user}_{token}_{language}/folder/file"; the work area uses
    /// "ekdavwroot" the same way. Values are lower case: callers compare them with lower-cased
    /// app-relative paths.
    /// </summary>
    public static class Constants
    {
        public const string imaginaryRootWithSlash = "/ekdavroot/";
        public const string imaginaryRootWithSlashEnd = "/ekdavroot";
        public const string imaginaryWorkAreaRoot = "/ekdavwroot";
        public const string imaginaryWorkAreaExpRoot = "/ekdavwexproot";
    }
}
