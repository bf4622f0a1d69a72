using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Framework
{
    public static class ObjectExtensions
    {
        /// <summary>A copy of the object made by a serialize and deserialize round trip (ObjectSerializer.DeepClone).</summary>
        public static T DeepClone<T>(this T instance) where T : class
        {
            return ObjectSerializer.DeepClone(instance);
        }
    }
}
