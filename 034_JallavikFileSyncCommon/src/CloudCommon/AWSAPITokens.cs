using System;

namespace Jallavik.Cloud.Common
{
    /// <summary>The keys and region of an AWS account.</summary>
    public class AWSAPITokens
    {
        public string AccessKey { get; set; }
        public string SecretKey { get; set; }
        public string Region { get; set; }
    }

    /// <summary>AWS keys are missing or empty.</summary>
    [Serializable]
    public class InvalidAPITokenException : Exception
    {
        public InvalidAPITokenException(string message)
            : base(message)
        {
        }
    }
}

namespace Jallavik.Cloud.Common.Amazon.BuildProcess
{
    /// <summary>A CMS build to upload to the installer bucket.</summary>
    public class BuildOptions
    {
        public string buildNumber { get; set; }
        public string localLocation { get; set; }
        public BuildConfiguration buildConfiguration { get; set; }
    }

    public enum BuildConfiguration
    {
        QA = 0,
        STAGING,
    }
}
