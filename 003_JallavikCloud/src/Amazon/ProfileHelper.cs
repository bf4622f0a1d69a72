/*
 * Deserializes a request string into a CloudServiceRequest. Any failure is written to the console,
 * and a default-constructed request is returned instead of an exception.
 */
namespace Jallavik.Cloud.Amazon
{
    using System;
    using Jallavik.FileSync.Common;
    using Common;

    public class ProfileHelper
    {
        public static CloudServiceRequest deserializeDeploymentArgumentsFromString(string externalArgs)
        {
            CloudServiceRequest cloudServiceArgs = new CloudServiceRequest();

            try
            {
                // The instance created above is replaced only when deserialization succeeds.
                cloudServiceArgs = Serializer.Deserialize<CloudServiceRequest>(externalArgs);
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
            }

            return cloudServiceArgs;
        }
    }
}
