namespace Jallavik.Cms
{
    using System;

    /// <summary>
    /// Thrown at design time when the site's server control web service (CmsConnection.ws, the
    /// setting WSPath) is not there: the controls catch it and show a placeholder.
    /// </summary>
    [Serializable]
    public class WsDneException : Exception
    {
        public WsDneException()
            : base("The server control web service does not exist; set WSPath (CmsSitePath).")
        {
        }

        public WsDneException(string message)
            : base(message)
        {
        }
    }
}
