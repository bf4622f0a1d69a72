using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;
using System;
using System.Collections.Generic;
using System.Web;

namespace Jallavik.Cms
{
    public class CmsDictionary : CMSGenericAPI<CmsDictionaryData, CmsDictionaryProperty>, ICmsDictionary
    {
        public CmsDictionary(EkRequestInformation requestInformation) : base(requestInformation) { }

        private Jallavik.Cms.DataIO.CmsDictionaryDAL CmsDictionaryDal
        {
            get
            {
                if (!(_CMSGenericDAL is Jallavik.Cms.DataIO.CmsDictionaryDAL))
                {
                    _CMSGenericDAL = new Jallavik.Cms.DataIO.CmsDictionaryDAL(RequestInformation);
                }
                return (Jallavik.Cms.DataIO.CmsDictionaryDAL)_CMSGenericDAL;
            }
        }

        public override void Add(CmsDictionaryData data)
        {
            base.Add(data);
            Reload();
        }

        public override void Update(CmsDictionaryData data)
        {
            base.Update(data);
            Reload();
        }

        public override void Delete(long id)
        {
            base.Delete(id);
            Reload();
        }

        /// <summary>
        /// Given a CmsDictionary and a name of an item, returns the value set for the CmsDictionary, name
        /// Returns default empty string if not found
        /// </summary>
        /// <param name="CmsDictionary">Settings CmsDictionary name</param>
        /// <param name="name">Item name in the CmsDictionary</param>
        public string GetValue(string CmsDictionary, string name)
        {
            string ret = "";
            foreach (CmsDictionaryData c in Load())
            {
                if (c.Name == CmsDictionary)
                {
                    ret = c.Values[name];
                    break;
                }
            }

            if (ret == null)
            {
                ret = "";
            }

            return ret;
        }

        /// <summary>
        /// Sets the value in the database for the item matching the combination of CmsDictionary + name
        /// If an item existed, it is updated with this value, else, a new item is created.
        /// </summary>
        public void SetValue(string CmsDictionary, string name, string value)
        {
            CmsDictionaryDal.SetValue(CmsDictionary, name, value);
            Reload();
        }

        /// <summary>
        /// Returns items from cache, or calls Reload if cache is not set
        /// </summary>
        public List<CmsDictionaryData> Load()
        {
            if (HttpContext.Current != null && HttpContext.Current.Application != null && HttpContext.Current.Application["JallavikCmsCmsDictionary"] != null)
            {
                return (List<CmsDictionaryData>)HttpContext.Current.Application["JallavikCmsCmsDictionary"];
            }
            else
            {
                return this.Reload();
            }
        }

        /// <summary>
        /// Reloads CmsDictionary CmsDictionary, and puts it into application cache
        /// </summary>
        public List<CmsDictionaryData> Reload()
        {
            List<CmsDictionaryData> Cms_DictionaryCache = GetList(new Criteria<CmsDictionaryProperty>());

            if (HttpContext.Current != null && HttpContext.Current.Application != null)
            {
                HttpContext.Current.Application["JallavikCmsCmsDictionary"] = Cms_DictionaryCache;
            }
            return Cms_DictionaryCache;
        }

        /// <summary>
        /// Formats @name.key@ with the value associated with it.
        /// </summary>
        public string Format(string text)
        {
            foreach (CmsDictionaryData d in Load())
            {
                if (d.Values != null && d.Values.Count > 0)
                {
                    for (int i = 0; i < d.Values.Count; i++)
                    {
                        string key = string.Format("@{0}.{1}@", d.Name, d.Values.Keys[i]);
                        string value = d.Values[i];
                        text = text.Replace(key, value);
                    }
                }
            }

            return text;
        }
    }
}
