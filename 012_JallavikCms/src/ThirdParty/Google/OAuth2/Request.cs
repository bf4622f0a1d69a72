/*
 * Parameter holders for a data request. Request carries the query fields and the token,
 * GaDataRequest adds an e-mail address, a scope and an X509 certificate, and McfDataRequest adds
 * nothing, so it differs only by type.
 */
using System;

namespace Jallavik.Cms.ThirdParty.Google.OAuth2
{
    public class Request
    {
        public string ProfileId { get; set; }
        public string Oauth_token { get; set; }
        public bool? PrettyPrint { get; set; }
        public string Dimensions { get; set; }
        public DateTime EndDate { get; set; }
        public string Filters { get; set; }
        public string Ids { get; set; }
        public int? MaxResults { get; set; }
        public string Metrics { get; set; }
        public string Segment { get; set; }
        public string Sort { get; set; }
        public DateTime StartDate { get; set; }
        public int? StartIndex { get; set; }
        public string ResourcePath { get; set; }
        public string MethodName { get; set; }

        /// <summary>
        /// Nothing is initialised: strings and the nullable ints start null, and StartDate and
        /// EndDate start at DateTime.MinValue rather than null, so an unset date has to be detected
        /// by comparing against that value.
        /// </summary>
        public Request()
        {
        }
    }

    public class GaDataRequest : Request
    {
        public GaDataRequest()
         {
             
        }
       
        public string EmailAddress { get; set; }
        public string Scope { get; set; }
        public System.Security.Cryptography.X509Certificates.X509Certificate2 Certificate { get; set; }
    }

    public class McfDataRequest : Request
    {
        public McfDataRequest()
        {

        }
    }
}
