/*
 * Builds API URLs by appending query-string parameters, each named modelName[key], to a fixed
 * route path. The static GetRoutePath can supply that path from a named route, ending in a slash.
 * BuildApiLink walks the dictionary and sends int, bool and string values to typed overloads. Each
 * overload converts its value to a string and extends the fragment, starting with "?" and then
 * using "&".
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Web;
using System.Web.Http;

namespace Jallavik.Cms.UX.Dashboard.Web.Utility
{
    public class ApiLinkBuilder
    {
        private readonly string routePath;
        private readonly string modelName;

        [ExcludeFromCodeCoverage]
        private ApiLinkBuilder()
        {
        }

        public ApiLinkBuilder(string routePath, string modelName)
        {
            if (string.IsNullOrEmpty(routePath) || string.IsNullOrEmpty(modelName))
            {
                throw new ArgumentNullException();
            }
            this.routePath = routePath;
            this.modelName = modelName;
        }

        [ExcludeFromCodeCoverage]
        public static string GetRoutePath(System.Web.Http.Routing.UrlHelper urlHelper, string routeName)
        {
            if (urlHelper == null || string.IsNullOrEmpty(routeName))
            {
                throw new ArgumentNullException();
            }
            // Route(routeName, null) resolves the named route with no route values; the added
            // slash lets BuildApiLink append "?" straight after it.
            return urlHelper.Route(routeName, null) + "/";
        }

        public string BuildApiLink(Dictionary<string, Object> pairs)
        {
            var fragment = string.Empty;

            if (pairs != null)
            {
                foreach (var key in pairs.Keys)
                {
                    var value = pairs[key];
                    // Only int, bool and string values add a parameter; null or any other type
                    // adds nothing. Boxed ints and bools are cast to nullable types to pick the
                    // matching overload.
                    if (value is int)
                    {
                        fragment = BuildQueryStringFragment(key, (int?)value, fragment);
                    }
                    if (value is bool)
                    {
                        fragment = BuildQueryStringFragment(key, (bool?)value, fragment);
                    }

                    if (value is string)
                    {
                        fragment = BuildQueryStringFragment(key, (string)value, fragment);
                    }

                }
            }
            // With routePath "api/x/", modelName "m" and pairs {page: 2, on: true, q: "a b"}, this
            // returns "api/x/?m[page]=2&m[on]=True&m[q]=a+b", in the dictionary's enumeration
            // order.
            return routePath + fragment;
        }
               
        private string BuildQueryStringFragment(string parameterName, int? parameterValue, string prefix = null)
        {
            if (parameterValue == null)
            {
                return prefix;
            }

            return BuildQueryStringFragment(parameterName, parameterValue.ToString(), prefix);
        }

        private string BuildQueryStringFragment(string parameterName, bool? parameterValue, string prefix = null)
        {
            if (parameterValue == null)
            {
                return prefix;
            }

            return BuildQueryStringFragment(parameterName, parameterValue.ToString(), prefix);
        }

        private string BuildQueryStringFragment(string parameterName, string parameterValue, string prefix = null)
        {
            // Once any parameter has been written the prefix is non-empty, so only the first
            // parameter gets "?".
            string prefixSeperator = string.IsNullOrEmpty(prefix)? "?" : "&";
            if (string.IsNullOrEmpty(parameterValue) == false)
            {
                // Values are URL encoded; names are inserted as given.
                return string.Format("{0}{1}{2}[{3}]={4}", prefix, prefixSeperator, modelName, parameterName, HttpUtility.UrlEncode(parameterValue));
            }
            // A null or empty value leaves the fragment unchanged, so the parameter is left out
            // rather than written as "m[name]=".
            return prefix;
        }
    }
}
