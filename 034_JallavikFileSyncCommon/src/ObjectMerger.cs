/*
 * Copies property values from one object onto another by reflection, carrying settings between
 * related parameter and profile types. A property is copied when it is writable on the source and
 * the target has a writable property with the same name and exact type. Scalar values overwrite
 * the target. List values are appended to an existing target list, or assigned by reference when
 * the target has none. The generic overload does the same for two objects of one type.
 */
namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;

    public static class ObjectMerger
    {
        /// <summary>
        /// A null on either side makes the call a no-op. With doNotMergeIfValueNull true, null
        /// source values leave the target untouched; with false, they overwrite it.
        /// </summary>
        public static void MergeState(object fromObject, object toObject, bool doNotMergeIfValueNull)
        {
            if (fromObject == null || toObject == null)
            {
                return;
            }

            PropertyInfo[] fromProperties = fromObject.GetType().GetProperties();
            PropertyInfo[] toProperties = toObject.GetType().GetProperties();

            object objectWithValue = null;
            bool isArraylist = false;
            System.Collections.IList objectOfList = null;

            PropertyInfo toPropertyInfo;

            for (int i = 0; i < fromProperties.Length; i++)
            {
                if (fromProperties[i].CanWrite)
                {
                    // Matching needs the exact same property type, so an int source property is
                    // not copied onto a long or int? target of the same name.
                    toPropertyInfo = toProperties.Where(p => p.Name == fromProperties[i].Name && p.PropertyType == fromProperties[i].PropertyType).FirstOrDefault();

                    if (toPropertyInfo != null && toPropertyInfo.CanWrite)
                    {
                        objectWithValue = null;
                        isArraylist = false;

                        // Any IList counts, arrays included; a null value is not taken as a list
                        // and follows the scalar path.
                        objectOfList = fromProperties[i].GetValue(fromObject, null) as System.Collections.IList;
                        if (objectOfList != null)
                        {
                            objectWithValue = objectOfList;
                            isArraylist = true;
                        }
                        else

                        objectWithValue = fromProperties[i].GetValue(fromObject, null);

                        // A null source list arrives here as a plain null value, so with the flag
                        // false it clears the target property.
                        if (!doNotMergeIfValueNull || objectWithValue != null)
                        {
                            if (isArraylist)
                            {
                                // Example: source [a, b] merged onto target [c] leaves the target
                                // as [c, a, b]; merging again adds a and b a second time.
                                var existingValue = toPropertyInfo.GetValue(toObject, null) as System.Collections.IList;
                                // With no existing target list, the source list object itself is
                                // assigned, so both objects then share one list.
                                if (existingValue == null)
                                    toPropertyInfo.SetValue(toObject, objectWithValue, null);
                                else
                                {
                                    // handle the Sync state setup
                                    AppendList(toObject, toPropertyInfo, existingValue, objectOfList);
                                }
                            }
                            else
                            {
                                toPropertyInfo.SetValue(toObject, objectWithValue, null);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Both objects share T, so one property array serves both sides and no name or type
        /// matching is needed.
        /// </summary>
        public static void MergeState<T>(T fromObject, T toObject, bool doNotMergeIfValueNull) where T : class, new()
        {
            if (fromObject == null || toObject == null)
            {
                return;
            }

            PropertyInfo[] properties = typeof(T).GetProperties();

            object objectWithValue = null;
            bool isArraylist = false;

            for (int i = 0; i < properties.Length; i++)
            {
                if (properties[i].CanWrite)
                {
                    objectWithValue = null;
                    isArraylist = false;

                    System.Collections.IList objectOfList = properties[i].GetValue(fromObject, null) as System.Collections.IList;
                    if (objectOfList != null)
                    {
                        objectWithValue = objectOfList;
                        isArraylist = true;
                    }
                    else

                    objectWithValue = properties[i].GetValue(fromObject, null);

                    if (!doNotMergeIfValueNull || objectWithValue != null)
                    {
                        if (isArraylist)
                        {
                            var existingValue = properties[i].GetValue(toObject, null) as System.Collections.IList;
                            if (existingValue == null)
                                properties[i].SetValue(toObject, objectWithValue, null);
                            else
                            {
                                // handle the Sync state setup
                                AppendList(toObject, properties[i], existingValue, objectOfList);
                            }
                        }
                        else
                        {
                            properties[i].SetValue(toObject, objectWithValue, null);
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Appends the source items to the target list. An array cannot grow, so the property gets
        /// a merged copy instead. The source count is read once, so a list merged into itself is
        /// doubled once.
        /// </summary>
        private static void AppendList(object toObject, PropertyInfo property, System.Collections.IList existingValue, System.Collections.IList objectOfList)
        {
            if (existingValue is System.Array)
            {
                // Arrays have a fixed size, so a new array of the target's element type is built.
                // Existing {1} plus source {2, 3} gives {1, 2, 3}, which replaces the property
                // value.
                var merged = System.Array.CreateInstance(existingValue.GetType().GetElementType(), existingValue.Count + objectOfList.Count);
                existingValue.CopyTo(merged, 0);
                objectOfList.CopyTo(merged, existingValue.Count);
                property.SetValue(toObject, merged, null);
                return;
            }
            for (int x = 0, count = objectOfList.Count; x < count; x++)
            {
                existingValue.Add(objectOfList[x]);
            }
        }
    }
}
