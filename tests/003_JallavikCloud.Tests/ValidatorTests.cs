using System;
using System.Reflection;
using Jallavik.Cloud.Azure.ServiceManagement;
using Jallavik.Cloud.Azure.Validator;
using Jallavik.Cloud.Common;
using Xunit;

namespace Jallavik.Cloud.Tests
{
    /// <summary>The checks before a deployment, and the blob sync's refusal of a storage account it cannot attach.</summary>
    public class ValidatorTests
    {
        private const string Subscription = "3f2504e0-4f89-11d3-9a0c-0305e82c3301";

        [Fact]
        public void ValidatorsRefuseAnEmptyNameAndAMalformedSubscriptionBeforeAnyCall()
        {
            var storage = new StorageValidator(Subscription, "").Validate();
            Assert.False(storage.IsValid);
            Assert.Equal("Invalid Storage.", storage.Message);

            var service = new HostedServiceValidator(Subscription, "", DeploymentSlot.Staging).Validate();
            Assert.False(service.IsValid);
            Assert.Equal("Invalid Service name.", service.Message);

            var subscription = new SubscriptionValidator("not-a-subscription").Validate();
            Assert.False(subscription.IsValid);
            Assert.Equal("Invalid subscription", subscription.Message);
        }

        /// <summary>The sync service creates the Azure sync manager by its type name; an account it cannot attach is refused there.</summary>
        [Theory]
        [InlineData("")]
        [InlineData("bad name!")]
        public void BlobSyncRefusesAnEmptyOrMalformedStorageAccountName(string accountName)
        {
            var error = Assert.Throws<TargetInvocationException>(() => new BlobSyncClient("azure", accountName, Convert.ToBase64String(new byte[64])));
            Assert.Equal("Unable to attach the container", error.InnerException.Message);
        }

        [Fact]
        public void BlobSyncAttachesAWellFormedAccount()
        {
            using (var client = new BlobSyncClient("azure", "jallaviksite", Convert.ToBase64String(new byte[64])))
            {
                Assert.IsType<Jallavik.Cloud.Azure.Sync.AzureBlobSyncManager>(client.BlobSyncService);
            }

            using (var client = new BlobSyncClient("amazon", "AKIAEXAMPLE", "secret"))
            {
                Assert.IsType<Jallavik.Cloud.Amazon.BlobSync.S3SyncManager>(client.BlobSyncService);
            }
        }

        /// <summary>The storage helpers that the sync and the Azure deployment build from an account's name and key send blob data over https.</summary>
        [Fact]
        public void AStorageAccountAttachedByItsNameAndKeyIsReachedOverHttps()
        {
            string key = Convert.ToBase64String(new byte[64]);
            Assert.Equal("https", new Jallavik.Cloud.Azure.AzureStorageHelper("jallaviksite", key).StorageAccount.BlobEndpoint.Scheme);
            Assert.Equal("https", new Jallavik.Cloud.Azure.AzureStorageHelper(new StorageAccount { StorageAccountID = "jallaviksite", StorageAccountKey = key }).StorageAccount.BlobEndpoint.Scheme);
        }
    }
}
