/*
 * Finds types in its own assembly by marker attribute or by name, and matches linker types to
 * query builders through the return type of their CreateQueryBuilder method. Attribute and linker
 * lookups are cached in static dictionaries for the life of the process, so later calls return the
 * same list instances without scanning again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Jallavik.DbSync.Core
{
    public static class DatabaseSyncReflector
    {
        private static Dictionary<Type, List<Type>> _typeLookUp = new Dictionary<Type, List<Type>>();
        private static Dictionary<string, List<Type>> _getLinkerTypesLookUp = new Dictionary<string, List<Type>>();

        public static List<Type> GetAllLinkerTypes()
        {
            return GetAllTypesImplementingAttribute(typeof(LinkerClassAttribute));
        }

        public static List<Type> GetAllQueryBuilderTypes()
        {
            return GetAllTypesImplementingAttribute(typeof(QueryBuilderClassAttribute));
        }

        /// <summary>
        /// Not cached. Keeps types whose full name ends in "querybuilder" in any letter case, and
        /// drops names containing "SyncQueryBuilder" (a case-sensitive check),
        /// BaseTableQueryBuilder and interfaces.
        /// </summary>
        public static List<Type> GetAllQueryBuilderTypesFromName()
        {
            Type[] types = typeof(DatabaseSyncReflector).Assembly.GetTypes();

            return types.Where(p => p.FullName.ToLower().EndsWith("querybuilder") 
                                && p.FullName.IndexOf("SyncQueryBuilder") == -1 
                                && p.Name != "BaseTableQueryBuilder" 
                                && !p.IsInterface).ToList();
        }

        public static List<Type> GetAllTypesImplementingAttribute(Type searchedAttributeType)
        {
            if (_typeLookUp.ContainsKey(searchedAttributeType))
            {
                return _typeLookUp[searchedAttributeType];
            }

            Type[] types = typeof(DatabaseSyncReflector).Assembly.GetTypes();
            // The attribute must be declared on the type itself, because inherited attributes are
            // not searched.
            List<Type> result = types.Where(p => p.GetCustomAttributes(searchedAttributeType, false) != null && p.GetCustomAttributes(searchedAttributeType, false).Length > 0).ToList();
            _typeLookUp.Add(searchedAttributeType, result);
            return result;
        }

        public static List<Type> GetLinkerTypes(Type queryBuilderImplementedInterface)
        {
            // The cache key is the interface's full name with a fixed prefix.
            string key = "GetLinkerTypes_" + queryBuilderImplementedInterface.FullName;

            if (_getLinkerTypesLookUp.ContainsKey(key))
            {
                return _getLinkerTypesLookUp[key];
            }

            List<Type> linkerTypes = GetAllLinkerTypes();
            List<Type> result = new List<Type>();
            for (int i = 0; i < linkerTypes.Count; i++)
            {
                MethodInfo[] methods = linkerTypes[i].GetMethods();
                // Takes the first public method named CreateQueryBuilder and keeps the linker when
                // that method's return type implements the given interface, which is looked up by
                // full name.
                var method = methods.Where(p => p.Name == "CreateQueryBuilder").FirstOrDefault();
                Type returnType = method.ReturnType;
                if (returnType.GetInterface(queryBuilderImplementedInterface.FullName) != null)
                {
                    result.Add(linkerTypes[i]);
                }
            }
            _getLinkerTypesLookUp.Add(key, result);
            return result;
        }
    }
}
