/*
 * Serializable holder that pairs an AsetConfigType tag with a string value and a description, all
 * as plain get/set properties with no checks.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using WcfValidation = System.ServiceModel;
 
using Jallavik.Cms.Common;
namespace Jallavik.Cms
{
  [Serializable]
  public class AssetConfigInfo
  {
    private AsetConfigType prop;
    public AsetConfigType Tag
    {
      get
      {
        return prop;
      }
      set
      {
        prop = value;
      }
    }
    /// <summary>
    /// Value and Description start as empty strings rather than null, while Tag starts at the
    /// enum's default value.
    /// </summary>
    private string data = "";
    public string Value
    {
      get
      {
        return data;
      }
      set
      {
        data = value;
      }
    }
    private string desc = "";
    public string Description
    {
      get
      {
        return desc;
      }
      set
      {
        desc = value;
      }
    }
  }//End Class
}
