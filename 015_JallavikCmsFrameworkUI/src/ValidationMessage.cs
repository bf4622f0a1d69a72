/*
 * Holds the resource identifier of a validation message; it is set in the constructor and can be
 * changed afterwards.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class ValidationMessage
    {
        public ValidationMessage (string resourceId)
        {
            ResourceId = resourceId;
        }

        public string ResourceId { get; set; }
    }
}
