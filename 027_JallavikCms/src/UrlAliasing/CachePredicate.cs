/*
 * Holds match criteria for manual URL alias entries and exposes them as predicate methods over
 * UrlAliasManualData. Each constructor fills a different subset of fields, and each find method
 * reads the fields of one constructor, so callers must pair them. Fields a constructor does not
 * set keep their defaults of 0, null or false.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.UrlAliasing
{
    internal class CachePredicate
    {
        private long _AliasId;
        private string _AliasName;
        private string _Host;
        private bool _IsEnabled;
        private int _ContentLanguage;
        private long _ContentId;
        public CachePredicate(long aliasId)
        {
            _AliasId = aliasId;
        }
        public CachePredicate(string aliasName, string host, int ContentLanguage, bool isEnabled)
        {
            _AliasName = aliasName;
            _Host = host;
            _IsEnabled = isEnabled;
            _ContentLanguage = ContentLanguage;
        }
        public CachePredicate(long contentId, int contentLanguage)
        {
            _ContentId = contentId;
            _ContentLanguage = contentLanguage;
        }
       /// <summary>
       /// Matches by Id only. With a constructor other than the aliasId one, _AliasId is 0.
       /// </summary>
       public Boolean find(UrlAliasManualData s)
        {
           return _AliasId.Equals(s.Id);
        }
       public Boolean findAlias(UrlAliasManualData s)
       {
           // Both alias and host compare case-insensitively. Built without the string constructor,
           // _AliasName is null and this call throws NullReferenceException.
           if (_AliasName.Equals(s.AliasName, StringComparison.OrdinalIgnoreCase) && _Host.Equals(s.HostName, StringComparison.OrdinalIgnoreCase))
           {
               return true;
           }
           return false;
       }
       public Boolean findTarget(UrlAliasManualData s)
       {
           // Compares the alias name against AliasPageName rather than AliasName, and also
           // requires the same enabled flag and language; _Host is not used here.
           if (_AliasName.Equals(s.AliasPageName, StringComparison.OrdinalIgnoreCase) && _IsEnabled.Equals(s.IsEnabled) && _ContentLanguage.Equals(s.ContentLanguage))
           {
               return true;
           }

           return false;
       }
      public Boolean findDefault(UrlAliasManualData s)
      {
          // Only an enabled default entry for the given content id and language matches.
          if (_ContentId.Equals(s.ContentId) && _ContentLanguage.Equals(s.ContentLanguage) && s.IsDefault && s.IsEnabled)
              return true;
              return false;
      }
            
      }
}
