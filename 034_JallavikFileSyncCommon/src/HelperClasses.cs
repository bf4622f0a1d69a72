using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms;
using Microsoft.Practices.Unity;
using System.Reflection;
using Jallavik.WindowsServices.Common;
using System.Data.SqlClient;
using System.Data;
using System.Collections;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Copies public writable properties declared on B between a B and a C that derives from it.
    /// Properties that exist only on C are never touched.
    /// </summary>
    public static class BaseOrChildObjectMergeHelper<C, B>
        where C : B, new()
        where B : new()
    {
        /// <summary>
        /// Copies the state property by property from the child object to the base object
        /// </summary>
        public static void MergeStateFromChildToBase(C fromChildClassObject, B toBaseClassObject, bool doNotMergeIfValueNull)
        {
            if (fromChildClassObject == null || toBaseClassObject == null)
                return;

            //Copy property by property
            PropertyInfo[] properties = typeof(B).GetProperties();

            object value = null;
            for (int i = 0; i < properties.Length; i++)
            {
                if (properties[i].CanWrite)
                {
                    value = null;

                    // A list is assigned by reference, so source and target end up sharing the
                    // same list instance.
                    IList isList = properties[i].GetValue(fromChildClassObject, null) as IList;
                    if (isList != null)
                    {
                        value = isList;
                    }
                    else
                    {
                        value = properties[i].GetValue(fromChildClassObject, null);
                    }

                    // When doNotMergeIfValueNull is true, null source values leave the target's
                    // value in place; otherwise nulls overwrite it.
                    if (!doNotMergeIfValueNull || value != null)
                    {
                        properties[i].SetValue(toBaseClassObject, value, null);
                    }
                }
            }
        }

        /// <summary>
        /// Every property is copied, including nulls, into a freshly constructed object.
        /// </summary>
        public static C CreateNewChildObject(B fromBaseClassObject)
        {
            C toChildClassObject = new C();
            MergeStateFromBaseToChild(fromBaseClassObject, toChildClassObject, false);
            return toChildClassObject;
        }

        public static B CreateNewBaseObject(C fromChildClassObject)
        {
            B toBaseClassObject = new B();
            MergeStateFromChildToBase(fromChildClassObject, toBaseClassObject, false);
            return toBaseClassObject;
        }


        /// <summary>
        /// Copies the state property by property from the base object to the child object
        /// </summary>
        public static void MergeStateFromBaseToChild(B fromBaseClassObject, C toChildClassObject, bool doNotMergeIfValueNull)
        {
            if (fromBaseClassObject == null || toChildClassObject == null)
                return;

            //Copy property by property
            PropertyInfo[] properties = typeof(B).GetProperties();

            object value = null;
            for (int i = 0; i < properties.Length; i++)
            {
                if (properties[i].CanWrite)
                {
                    value = null;

                    IList isList = properties[i].GetValue(fromBaseClassObject, null) as IList;
                    if (isList != null)
                    {
                        value = isList;
                    }
                    else
                    {
                        value = properties[i].GetValue(fromBaseClassObject, null);
                    }

                    if (!doNotMergeIfValueNull || value != null)
                    {
                        properties[i].SetValue(toChildClassObject, value, null);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Should only be used for the data that does not need to cross platforms as system.object is not cross platform
    /// Should be used when you know for sure you will not be transferring this object over WCF otherwise the 
    /// underlying type cannot be guarenteed
    /// to be available when deserializing
    /// </summary>
    public static class SameObjectMergeHelper<T>
    {
        /// <summary>
        /// Copies the state property by property from one object to the other;
        /// list items are appended to an existing list on the target
        /// </summary>
        public static void MergeState(T fromObject, T toObject, bool doNotMergeIfValueNull)
        {
            // Nothing is copied if either object is null.
            if (fromObject == null || toObject == null)
                return;

            //Copy property by property
            PropertyInfo[] properties = typeof(T).GetProperties();
            

            object value = null;
            bool isListType = false;

            for (int i = 0; i < properties.Length; i++)
            {
                if (properties[i].CanWrite)
                {
                    value = null;
                    isListType = false;

                    IList isList = properties[i].GetValue(fromObject, null) as IList;
                    if (isList != null)
                    {
                        value = isList;
                        isListType = true;
                    }
                    else
                    {
                        value = properties[i].GetValue(fromObject, null);
                    }

                    if (!doNotMergeIfValueNull || value != null)
                    {
                        // A non-null target list gets the source items appended, so merging twice
                        // duplicates them. A null target list is replaced by the source list
                        // itself.
                        if (isListType)
                        {
                            IList merge = properties[i].GetValue(toObject, null) as IList;
                            if (merge == null)
                            {
                                properties[i].SetValue(toObject, value, null);
                            }
                            else
                            {
                                for (int j = 0; j < isList.Count; j++)
                                {
                                    merge.Add(isList[j]);
                                }
                            }
                        }
                        else
                        {
                            properties[i].SetValue(toObject, value, null);
                        }
                    }
                }
            }
        }
    }

    public static class ReadSafe
    {
        /// <summary>
        /// Marks null as "NULL" and whitespace-only text as "EMPTY", so log output tells them apart
        /// from real values.
        /// </summary>
        public static string GetString(object displayValue)
        {
            if (displayValue == null)
            {
                return "NULL";
            }

            string displayValueAsStr = displayValue.ToString();
            if (displayValueAsStr != null && displayValueAsStr.Trim().Length == 0)
            {
                return "EMPTY";
            }

            return displayValueAsStr;
        }
    }
}
