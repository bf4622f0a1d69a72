/*
 * Resolves the stored file handle for an asset requested over HTTP. Requests that are not
 * load-balance file requests must carry the "ecm" cookie and pass UserHasPerms.
 * GetPrivateAssetFileName decodes the cookie and rejects a zero user id, an empty site id or a
 * zero unique id. UserHasPerms admits three built-in user ids and otherwise asks the
 * CheckPermissionsForContent stored procedure.
 */
namespace Jallavik.ASM.BrameRia
{
  using System;
  using System.IO;
  using System.Data.Common;
  using Microsoft.Practices.EnterpriseLibrary.Data;
  using System.Data;
  using System.Web;
  using System.Web.Security;
  using Jallavik.ASM.AssetConfig;
  using Jallavik.ASM.FileHandler;
  using EkConstants = Jallavik.Cms.Common.EkConstants;

  public class PrivateAssetsHelper
  {
    /// <summary>
    /// Name of the request cookie whose decoded values carry user_id, site_id and unique_id.
    /// </summary>
    private const string cookieName = "ecm";

    private static PrivateAssetsHelper instance;

    private PrivateAssetsHelper()
    {
    }

    /// <summary>
    /// Creates the helper on first read and returns that same object afterwards; the private
    /// constructor makes this the only way to get one.
    /// </summary>
    public static PrivateAssetsHelper Instance
    {
      get
      {
        if (instance == null)
        {
          instance = new PrivateAssetsHelper();
        }

        return instance;
      }
    }

    public string GetPrivateAssetFileName(HttpContext ctxt)
    {
      int uniqueId = -1;
      long userId = -1;
      string siteId = "";
      string fileName = string.Empty;
      // Load-balance file requests skip the cookie and permission checks and go straight to the
      // asset lookup.
      bool isPrivateRequest = !LoadBalanceRequestFile.isLoadBalanceFileRequest(ctxt);
      string fileNameWoExtension = ctxt.Request.PhysicalPath;
      // Without the cookie, a private request keeps userId at -1 and still reaches the permission
      // check with that value.
      if (isPrivateRequest && ctxt.Request.Cookies.Get(PrivateAssetsHelper.cookieName) != null)
      {
        HttpCookie CMSCookie = HttpContext.Current.Request.Cookies.Get(PrivateAssetsHelper.cookieName);
        CMSCookie = Jallavik.Cms.CookieEncryption.SecureCookie.Decode(CMSCookie);
        // long.Parse throws if user_id is absent or not numeric; a parsed value of 0 is refused
        // below.
        userId = long.Parse(CMSCookie["user_id"]);
        if (userId == 0)
        {
          throw new System.UnauthorizedAccessException("You do not have access to the requested resource only users with permissions can access private resources");
        }
        siteId = CMSCookie["site_id"];
        if (siteId == "")
        {
          throw new System.UnauthorizedAccessException("You do not have access to the requested resource only users with permissions  can access private resources");
        }
        uniqueId = int.Parse(CMSCookie["unique_id"]);
        if (uniqueId == 0)
        {
          throw new System.UnauthorizedAccessException("You do not have access to the requested resource only users with permissions  can access private resources");
        }
      }

      // The asset id is the physical file name without its extension, so a request for ...\123.pdf
      // checks and loads asset "123".
      if (!isPrivateRequest || UserHasPerms(Path.GetFileNameWithoutExtension(fileNameWoExtension), userId))
      {
        AssetData tempAsset = new AssetData();
        tempAsset.AssetDataFromAssetID(Path.GetFileNameWithoutExtension(Path.GetFileName(fileNameWoExtension)));
        fileName = tempAsset.Handle; 
      }
      else
      {
        throw new UnauthorizedAccessException("You do not have access to the requested resource only users with permissions can access private resources");
      }

      return fileName;
    }

    private bool UserHasPerms(string assetID, long userId)
    {
      // These three built-in user ids pass without touching the database.
      if (userId == EkConstants.BuiltIn || userId == EkConstants.InternalAdmin || userId == EkConstants.AdminUser)
      {
        return true;
      }
      int retVal = 0;
      DatabaseProviderFactory factory = new DatabaseProviderFactory();
      Database db = factory.CreateDefault();
      DbCommand dbCommand = db.GetStoredProcCommand("CheckPermissionsForContent");
      db.AddInParameter(dbCommand, "inAssetID", DbType.String, assetID);
      db.AddInParameter(dbCommand, "inUserID", DbType.Int64, userId);
      db.AddOutParameter(dbCommand, "retVal", DbType.Int32, retVal);
      db.ExecuteNonQuery(dbCommand);
      // The procedure answers through its retVal output parameter, and any non-zero value grants
      // access.
      retVal = (int)db.GetParameterValue(dbCommand, "retVal");
      return (retVal != 0);
    }
  }
}
