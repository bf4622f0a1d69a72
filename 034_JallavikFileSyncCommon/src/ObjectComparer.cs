namespace Jallavik.FileSync.Common
{
    using System;
    using System.Reflection;

    public static class ObjectComparer<T>
    {
        /// <summary>
        /// Only public properties are compared, each through Equals, so lists and other reference
        /// members compare by reference. Null arguments make GetValue throw on instance properties.
        /// </summary>
        public static bool SimpleObjectCompare(T object1, T object2)
        {
            PropertyInfo[] properties = typeof(T).GetProperties();

            object object1Property = null;
            object object2Property = null;

            // loop thru properties
            for (int i = 0; i < properties.Length; i++)
            {
                // get property
                object1Property = properties[i].GetValue(object1, null);
                object2Property = properties[i].GetValue(object2, null);

                // compare this properties value in each and break out immediately if they are different
                if (!object.Equals(object1Property, object2Property))
                {
                    return false;
                }
            }

            // if everything has been equal then return true
            return true;
        }

    }
}
