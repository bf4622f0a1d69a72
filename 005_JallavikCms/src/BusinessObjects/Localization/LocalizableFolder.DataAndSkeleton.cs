using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.XPath;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// The folder's data and its skeleton. A folder is not localized itself: an export expands it
    /// into the items it holds, and its name and description, which all languages share, are only
    /// carried in a skeleton as Title and Description.
    /// </summary>
    internal partial class LocalizableFolder
    {
        /// <summary>
        /// The folder, read on first use; null when it cannot be read.
        /// </summary>
        private FolderData Data
        {
            get
            {
                if (null == data && Id > 0)
                {
                    try
                    {
                        data = ObjectFactory.GetFolder(requestInfo).GetItem(Id, false);
                    }
                    catch (Exception ex)
                    {
                        EkException.LogException(ex);
                    }
                }
                return data;
            }
        }

        public string Title
        {
            get { return (Data != null) ? Data.Name : string.Empty; }
        }

        public int ItemCount
        {
            get { return (Data != null) ? 1 : 0; }
        }

        public LocalizationJobDataSet.LocalizationSkeletonRow.Types SkeletonType
        {
            get { return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Unknown; }
        }

        public LocalizationState LocalizationState
        {
            get { return LocalizationState.NotLocalizable; }
        }

        /// <summary>
        /// A folder holds no modification date.
        /// </summary>
        public DateTime DateModified
        {
            get { return DateTime.MinValue; }
        }

        public List<NameValueString> Properties
        {
            get { return null; }
        }

        public LocalizableCmsObjectType LocalizableType
        {
            get { return LocalizableCmsObjectType.Folder; }
        }

        /// <summary>
        /// The folder itself is never translated; its items are, one by one.
        /// </summary>
        public bool NeedsTranslationToLanguage(int targetLanguageId)
        {
            return false;
        }

        public string SerializeXliffSkeleton(XliffSkeleton skeleton)
        {
            StringBuilder sb = new StringBuilder();
            if (Data != null)
            {
                if (!string.IsNullOrEmpty(Data.Name))
                {
                    sb.Append("<xlf:group resname=\"Title\" maxwidth=\"75\" size-unit=\"char\"><skeleton>");
                    sb.Append(XliffSkeleton.MakeTextSafe(Data.Name));
                    sb.AppendLine("</skeleton></xlf:group>");
                }
                if (!string.IsNullOrEmpty(Data.Description))
                {
                    sb.Append("<xlf:group resname=\"Description\" maxwidth=\"255\" size-unit=\"char\"><skeleton>");
                    sb.Append(XliffSkeleton.MakeTextSafe(Data.Description));
                    sb.AppendLine("</skeleton></xlf:group>");
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Reads Title and Description back into the folder's data (a missing one reads as empty).
        /// </summary>
        public void DeserializeXliffSkeleton(XliffSkeleton skeleton)
        {
            XPathNavigator body = skeleton.XliffBody;
            data = new FolderData();
            data.Id = Id;
            data.Name = skeleton.GetValueAsString(body, "xlf:group[@resname='Title']/skeleton", string.Empty);
            data.Description = skeleton.GetValueAsString(body, "xlf:group[@resname='Description']/skeleton", string.Empty);
        }

        /// <summary>
        /// Writes nothing: a folder's name and description are the same in every language, so a
        /// translation of them has no place to go.
        /// </summary>
        public void UpdateData(int sourceLanguageId)
        {
        }
    }
}
