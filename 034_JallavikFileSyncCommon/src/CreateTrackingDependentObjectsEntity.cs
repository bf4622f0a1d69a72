/*
 * Empty serializable data contract used as the entity type of
 * CreateTrackingDependentObjectsResult.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class CreateTrackingDependentObjectsEntity
    {
        public CreateTrackingDependentObjectsEntity()
        {
        }

    }
}
