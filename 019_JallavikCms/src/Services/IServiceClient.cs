/*
 * Declares a WCF service contract whose implementers hold an authentication token.
 */
using System.ServiceModel;

namespace Jallavik.Cms.Services
{
	[ServiceContract]
	public interface IServiceClient
	{
		/// <summary>
		/// Properties are not WCF operations, so callers never see this token as a service call.
		/// </summary>
		string AuthenticationToken { get; set; }
	}
}
