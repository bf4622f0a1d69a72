/*
 * Tests the Amazon and Azure deployment pieces using made-up credentials. One test calls the
 * Amazon provisioning service's public-address lookup and expects CloudFormation's own exception.
 * Another drives the Azure package's web.config rewrite through a derived class. A theory builds
 * the combined CloudFormation template for several combinations of instance count, auto-scaling,
 * security group and CDN. It then parses the template as JSON and checks which parameters and
 * resources it holds.
 */
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Xml;
using Jallavik.Cloud.Amazon.Deployment.EC2;
using Jallavik.Cloud.Common;
using Xunit;

namespace Jallavik.Cloud.Tests
{
    /// <summary>An Amazon deployment's CloudFormation template, and a deployment call reaching the cloud's client.</summary>
    public class DeploymentTests
    {
        /// <summary>The sync service asks for a stack's address through the provisioning client, which creates 003's service by its type name.</summary>
        [Fact]
        public void AStacksAddressIsAskedOfCloudFormationWhichIsNotReachableHere()
        {
            // The "amazon" argument picks the Amazon back-end; the test uses only its Provisioning
            // service.
            var provisioning = new CloudProvisioningClient("amazon").Provisioning;
            // The lookup gets as far as a CloudFormation request and fails there. The test expects
            // the SDK's exception rather than one of the program's own.
            var error = Assert.Throws<global::Amazon.CloudFormation.AmazonCloudFormationException>(() => provisioning.GetAmazonPublicDns("site1", "AKIAEXAMPLE", "secret", 1, "us-east-1"));
            // The message names the us-east-1 endpoint, so the region argument chose the host that
            // was called.
            Assert.Contains("cloudformation.us-east-1.amazonaws.com", error.Message);
        }

        /// <summary>
        /// A derived class is the test's way to call FixDataCacheClients on a document it builds
        /// itself.
        /// </summary>
        private class CachingPackage : Jallavik.Cloud.Azure.Package.PackageHelper
        {
            public void Fix(XmlDocument webConfig, SiteInfo site)
            {
                FixDataCacheClients(webConfig, site);
            }
        }

        /// <summary>An Azure package's web.config gets the site's cache client settings once, and its session state even where it had none.</summary>
        [Fact]
        public void ThePackagesWebConfigHoldsOneCacheClientSectionAndTheSessionState()
        {
            // CachingConfiguration is a fragment with three sibling elements, not a document: a
            // section declaration, a client block and a sessionState element.
            var site = new SiteInfo
            {
                CachingConfiguration = "<configSections><section name=\"dataCacheClients\" type=\"Cache.Section\" /></configSections>"
                    + "<dataCacheClients><dataCacheClient name=\"default\" /></dataCacheClients>"
                    + "<sessionState mode=\"Custom\" customProvider=\"CacheSession\" />",
            };
            var webConfig = new XmlDocument();
            // The starting web.config already declares the section and has a client named "old",
            // while its system.web has no sessionState. One run therefore covers both a
            // replacement and an addition.
            webConfig.LoadXml("<configuration><configSections><section name=\"dataCacheClients\" type=\"Cache.Section\" /></configSections>"
                + "<dataCacheClients><dataCacheClient name=\"old\" /></dataCacheClients><system.web /></configuration>");

            new CachingPackage().Fix(webConfig, site);

            // Exactly one block must remain, so the site's block replaces the old one instead of
            // being added beside it.
            Assert.Equal(1, webConfig.SelectNodes("//configuration/dataCacheClients").Count);
            // The only client left is the site's "default"; "old" is gone.
            Assert.Equal("default", webConfig.SelectSingleNode("//dataCacheClients/dataCacheClient").Attributes["name"].Value);
            // sessionState is created under the empty system.web, with the site's mode.
            Assert.Equal("Custom", webConfig.SelectSingleNode("//system.web/sessionState").Attributes["mode"].Value);
        }

        /// <summary>
        /// Rows: one plain server; three servers with a new security group and CDN; two instances
        /// with an auto-scaling maximum of 4, which yields a single launch configuration.
        /// </summary>
        [Theory]
        [InlineData(1, 0, false, false)]
        [InlineData(3, 0, true, true)]
        [InlineData(2, 4, false, true)]
        public void TheTemplateIsValidJsonWithAServerAndAWaitConditionPerInstance(int instances, int autoScaleMax, bool createSecurityGroup, bool cdn)
        {
            var arguments = new ServiceArguments
            {
                AccessKey = "AKIAEXAMPLE",
                SecretKey = "secret",
                ComputeArguments = new ComputeArguments
                {
                    Name = "site1",
                    IntanceType = "m1.small",
                    InstanceCount = instances,
                    AutoScalingInstanceMaxCount = autoScaleMax,
                    CreateSecurityGroup = createSecurityGroup,
                    SecurityGroup = new SecurityGroupArguments { GroupName = "web" },
                    KeyPair = new KeyPairArguments { KeyName = "key1" },
                },
                StorageArguments = new StorageArguments { BucketName = "site1bucket" },
                CDNArguments = new CDNArguments { EnableCDN = cdn, CreateCloudFrontDistribution = cdn },
            };
            // Any nonzero maximum turns auto-scaling on, and the same flag is passed to the
            // template builder.
            bool autoScale = autoScaleMax != 0;

            string body = new Compute("AKIAEXAMPLE", "secret", "us-east-1").CombinedTemplateBody(arguments, "9.1", autoScale);

            // DeserializeObject gives a Dictionary<string, object> for a JSON object. Both the
            // parse and the cast fail unless the body is a valid JSON object.
            var template = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(body);
            var parameters = (Dictionary<string, object>)template["Parameters"];
            var resources = (Dictionary<string, object>)template["Resources"];
            // With auto-scaling, only resource 1 is expected. For the row (2, 4, …) servers is 1
            // even though two instances were asked for.
            int servers = autoScale ? 1 : instances;
            for (int i = 1; i <= servers; i++)
            {
                // Servers are numbered from 1, each with a wait condition of the same number. The
                // type is a launch configuration under auto-scaling and an EC2 instance otherwise.
                Assert.Equal(autoScale ? "AWS::AutoScaling::LaunchConfiguration" : "AWS::EC2::Instance", ((Dictionary<string, object>)resources["Jallavik" + i])["Type"]);
                Assert.True(resources.ContainsKey("JallavikWaitCondition" + i));
            }

            // Nothing past the count exists: for three servers, resource 4 must be absent.
            Assert.False(resources.ContainsKey("Jallavik" + (servers + 1)));
            // An existing security group is a parameter the stack request fills; a new one is a resource.
            Assert.Equal(!createSecurityGroup, parameters.ContainsKey("JallavikSecurityGroup"));
            Assert.Equal(createSecurityGroup, resources.ContainsKey("JallavikSecurityGroup"));
            // An auto-scaling group resource appears only when a maximum was given.
            Assert.Equal(autoScale, resources.ContainsKey("JallavikAutoScalingGroup"));
            // The CDN flag alone decides whether a CloudFront resource is added.
            Assert.Equal(cdn, resources.ContainsKey("JallavikCloudFront"));
            // The version argument "9.1" appears in the installer URL, once as a folder and once,
            // without its dot, in the file name.
            Assert.Contains("https://s3.amazonaws.com/EKTRONAWSINSTALLER/release/9.1/cms400basev91.exe", body);
            // No placeholder ending in "Token%>" may survive into the body.
            Assert.DoesNotContain("Token%>", body);
        }
    }
}
