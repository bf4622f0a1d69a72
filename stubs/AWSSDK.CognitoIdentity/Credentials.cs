// Stand-in for the AWSSDK.CognitoIdentity library (no registry here serves it): only the
// Credentials model that 010 fills and hands to the S3 client; it hands on to AWSSDK.Core.
using Amazon.Runtime;

namespace Amazon.CognitoIdentity.Model
{
    /// <summary>
    /// Temporary credentials (key, secret, session token) usable wherever the SDK takes AWSCredentials.
    /// </summary>
    public class Credentials : AWSCredentials
    {
        public string AccessKeyId { get; set; }

        public string SecretKey { get; set; }

        public string SessionToken { get; set; }

        public override ImmutableCredentials GetCredentials()
        {
            return new ImmutableCredentials(AccessKeyId, SecretKey, SessionToken);
        }
    }
}
