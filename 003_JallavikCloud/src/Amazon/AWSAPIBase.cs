/*
 * Base for AWS service wrappers. Its token constructor stores the credentials and throws
 * InvalidAPITokenException unless the tokens, access key and secret key are all present.
 */
namespace Jallavik.Cloud.Amazon
{
	using Jallavik.Cloud.Common;

	public abstract class AWSAPIBase
	{
		public AWSAPITokens apiTokens { get; private set; }

		protected AWSAPIBase() { }

		protected AWSAPIBase(AWSAPITokens apiTokens)
		{
			this.apiTokens = apiTokens;
			
			if (!isTokenSafe())
			{
				throw new InvalidAPITokenException("AWS API Tokens were not provided");
			}
		}

		protected bool isTokenSafe()
		{
			return null != apiTokens && !string.IsNullOrEmpty(apiTokens.AccessKey) && !string.IsNullOrEmpty(apiTokens.SecretKey);
		}
	}
}
