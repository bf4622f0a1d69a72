/*
 * Empty serializable data contract with only a parameterless constructor and no fields or
 * properties.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class CreateTrackingDependentObjectsParameter
    {
        public CreateTrackingDependentObjectsParameter()
        {
        }

    }
}
