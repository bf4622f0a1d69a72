/*
 * Declares an internal data-access class for alias patterns that passes the request information to
 * its base class and adds no members of its own.
 */
using Jallavik.Cms.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
   internal class AliasPatternDal:Jallavik.Cms.DataIO.BaseBusinessDal
    {
       public AliasPatternDal(EkRequestInformation requestInformation)
           : base(requestInformation)
        {
        }

    }
}
