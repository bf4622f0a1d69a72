/*
 * Base class for the validators, holding one check that rejects a null or empty access key or
 * secret key.
 */
using System;

namespace Jallavik.Cloud.Amazon
{
    public abstract class Validator
    {
        internal virtual bool IsValidSubscription(string AccessKey, string SecretKey)
        {
            if ((String.IsNullOrEmpty(AccessKey) || String.IsNullOrEmpty(SecretKey)))
            {
                return false;
            }
            return true;
        }
    }
}
