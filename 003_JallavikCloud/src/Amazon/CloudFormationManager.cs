/*
 * Reads the outputs of a CloudFormation stack. The manager lazily builds a client from the
 * inherited tokens and describes the named stack, and the validator confirms the response holds a
 * first stack with a non-empty output list before that list is used. getOutputValue filters those
 * outputs by key, so both public methods fall back to empty results instead of returning null.
 */
namespace Jallavik.Cloud.Amazon
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	using global::Amazon;
	using global::Amazon.CloudFormation;
	using global::Amazon.CloudFormation.Model;

	using Jallavik.Cloud.Common;

	public class CloudFormationManager : AWSAPIBase
	{
		private AmazonCloudFormation _cloudFormationClient;

		private AmazonCloudFormation CloudFormationClient
		{
			get
			{
				if (null == _cloudFormationClient)
				{
					AmazonCloudFormationConfig CloudFormationClientConfig = new AmazonCloudFormationConfig();

					// The region is inserted into the service host name. An empty region keeps the
					// config's default endpoint.
					if (!String.IsNullOrEmpty(apiTokens.Region))
					{
						CloudFormationClientConfig.ServiceURL = string.Format("https://cloudformation.{0}.amazonaws.com", apiTokens.Region);
					}

					_cloudFormationClient = AWSClientFactory.CreateAmazonCloudFormationClient(apiTokens.AccessKey, apiTokens.SecretKey, CloudFormationClientConfig);
				}

				return _cloudFormationClient;
			}
		}

		public CloudFormationManager(AWSAPITokens apiTokens) : base(apiTokens) { }

		public List<Output> getOutputs(string stackName)
		{
			List<Output> outputs = new List<Output>();

			DescribeStacksResponse stackData = CloudFormationClient.DescribeStacks(new DescribeStacksRequest { StackName = stackName });

			// Only the first described stack is read. A missing response, no stacks or no outputs
			// leave the empty list in place.
			if (CloudFormationResponseValidator.isDescribeStacksResponseSafeWithOutputs(stackData))
			{
				outputs = stackData.DescribeStacksResult.Stacks[0].Outputs;
			}

			return outputs;
		}

		public string getOutputValue(string outputKey, string stackName)
		{
			string value = "";
			var outputs = getOutputs(stackName);
			// When several outputs share the key, the first one wins. No match returns the empty
			// string.
			var namedOutput = outputs.Select(x => x).Where(x => x.OutputKey == outputKey).ToList();

			if (null != namedOutput && namedOutput.Count > 0)
			{
				value = namedOutput[0].OutputValue;
			}

			return value;
		}
	}

	internal class CloudFormationResponseValidator
	{
		internal static bool isDescribeStacksResponseSafe(DescribeStacksResponse stackDescription)
		{
			// Checks each level in order so that && stops before dereferencing a null response,
			// result or stack list.
			return null != stackDescription && null != stackDescription.DescribeStacksResult && null != stackDescription.DescribeStacksResult.Stacks && stackDescription.DescribeStacksResult.Stacks.Count > 0;
		}

		internal static bool isDescribeStacksResponseSafeWithOutputs(DescribeStacksResponse stackDescription)
		{
			return isDescribeStacksResponseSafe(stackDescription) && null != stackDescription.DescribeStacksResult.Stacks[0].Outputs && stackDescription.DescribeStacksResult.Stacks[0].Outputs.Count > 0;
		}
	}
}
