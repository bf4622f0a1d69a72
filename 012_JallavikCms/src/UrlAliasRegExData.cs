/*
 * Describes one regular-expression URL alias rule for a site: a name, the expression, its map, the
 * transformed URL, an enabled flag, a RegExPriority and a timestamp, keyed by a regex id. The
 * three constructors fill the same fields, the shorter ones through defaults. The properties then
 * read and write those fields without checks.
 */
namespace Jallavik.Cms
{
    using System;

    using Microsoft.Practices.EnterpriseLibrary.Validation;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    [Serializable]
    public class UrlAliasRegExData : CmsData<UrlAliasRegExData>
    {
        #region Members

        long _RegExId;
        long _SiteId;
        string _ExpressionName = string.Empty;
        string _Expression = string.Empty;
        string _ExpressionMap = string.Empty;
        string _TransformedUrl = string.Empty;
        bool _IsEnabled;
        EkEnumeration.RegExPriority _Priority;
        DateTime _TimeStamp;

        #endregion

        #region Constructors

        /// <summary>
        /// Leaves the strings at their empty initializers, the ids at 0 and IsEnabled false. The
        /// priority takes its type's default, and TimeStamp is DateTime.MinValue.
        /// </summary>
        public UrlAliasRegExData() { }
        /// <summary>
        /// Chains to the full constructor with regex id 0, an empty transformed URL, disabled,
        /// Regular priority and DateTime.MinValue, so a rule built this way starts disabled.
        /// </summary>
        public UrlAliasRegExData(string expressionName, long siteId, string expression, string expressionMap)
            : this(expressionName, siteId, expression, expressionMap, 0, String.Empty, false, EkEnumeration.RegExPriority.Regular, DateTime.MinValue) {  }
        /// <summary>
        /// Assigns every field directly, overriding the string initializers, so a null argument is
        /// stored as null. The argument order, with name before site id, differs from the field
        /// order.
        /// </summary>
        public UrlAliasRegExData(string expressionName, long siteId, string expression, string expressionMap,
            long regexId, string transformedUrl, bool isEnabled, EkEnumeration.RegExPriority priority, DateTime timeStamp)
        {
            _SiteId = siteId;
            _Expression = expression;
            _ExpressionMap = expressionMap;
            _ExpressionName = expressionName;
            _RegExId = regexId;
            _TransformedUrl = transformedUrl;
            _IsEnabled = isEnabled;
            _Priority = priority;
            _TimeStamp = timeStamp;
        }

        #endregion

        #region Properties

        public long RegExId
        {
            get { return _RegExId; }
            set { _RegExId = value; }
        }

        public long SiteId
        {
            get { return _SiteId; }
            set { _SiteId = value; }
        }

        public string ExpressionName
        {
            get { return _ExpressionName; }
            set { _ExpressionName = value; }
        }

        public string Expression
        {
            get { return _Expression; }
            set { _Expression = value; }
        }

        public string ExpressionMap
        {
            get { return _ExpressionMap; }
            set { _ExpressionMap = value; }
        }

        public string TransformedUrl
        {
            get { return _TransformedUrl; }
            set { _TransformedUrl = value; }
        }

        public bool IsEnabled
        {
            get { return _IsEnabled; }
            set { _IsEnabled = value; }
        }

        public EkEnumeration.RegExPriority Priority
        {
            get { return _Priority; }
            set { _Priority = value; }
        }

        public DateTime TimeStamp
        {
            get { return _TimeStamp; }
            set { _TimeStamp = value; }
        }

        #endregion
    }
}
