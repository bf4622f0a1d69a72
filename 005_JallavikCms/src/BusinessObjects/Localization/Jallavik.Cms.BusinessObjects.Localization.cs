using System;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Localization {
    
    /// <summary>
    /// Count of a unit type.
    /// </summary>
    public struct CountUnit {
        
        /// <summary>
        /// Unit type
        /// </summary>
        public CountUnitType Unit;
        
        /// <summary>
        /// Unit count
        /// </summary>
        public int Count;
    }
    
    /// <summary>
    /// Unit types that can be counted.
    /// </summary>
    public enum CountUnitType {
        
        /// <summary>
        /// Unit type Word
        /// </summary>
        Word = 0,
        
        /// <summary>
        /// Unit type Page
        /// </summary>
        Page = 1,
        
        /// <summary>
        /// Unit type Character
        /// </summary>
        Character = 2,
        
        /// <summary>
        /// Unit type Line
        /// </summary>
        Line = 3,
    }
    
    /// <summary>
    /// Localizable cms object.
    /// </summary>
    public interface ILocalizable {
        
        /// <summary>
        /// Gets object localization type.
        /// </summary>
        global::Jallavik.Cms.Localization.LocalizableCmsObjectType LocalizableType {get;}

        /// <summary>
        /// Identifier of the localizable object. Like the other identity members it is read-only
        /// here, so only the implementing object decides its value.
        /// </summary>
        long Id {get;}

        /// <summary>
        /// Property for LanguageId
        /// </summary>
        int LanguageId {get;}

        /// <summary>
        /// Property for Title
        /// </summary>
        string Title {get;}

        /// <summary>
        /// Property for DataObject
        /// </summary>
        object DataObject {get;}

        /// <summary>
        /// Property for ItemCount
        /// </summary>
        int ItemCount {get;}

        /// <summary>
        /// Property for SkeletonType
        /// </summary>
        global::Jallavik.Cms.LocalizationJobDataSet.LocalizationSkeletonRow.Types SkeletonType {get;}

        /// <summary>
        /// Abbr for type.
        /// </summary>
        string TypeAbbrev {get;}

        /// <summary>
        /// Property for LocalizationState
        /// </summary>
        global::Jallavik.Cms.Localization.LocalizationState LocalizationState {get;}

        /// <summary>
        /// Last date of modification.
        /// </summary>
        DateTime DateModified {get;}

        /// <summary>
        /// Additional property values for export.
        /// </summary>
        List<NameValueString> Properties {get;}

        /// <summary>
        /// Reference files.
        /// </summary>
        List<ReferenceFile> ReferenceFiles {get;}

        /// <summary>
        /// List of notes and for what language.
        /// </summary>
        List<NoteData> Notes {get;}

        /// <summary>
        /// Amounts for word, page, character and line counts.
        /// </summary>
        List<CountUnit> Counts {get;}

        /// <summary>
        /// Get or set the LocalizableExportItem
        /// </summary>
        global::Jallavik.Cms.Localization.LocalizableItem LocalizableExportItem {
            // This is the only member of ILocalizable with a setter, so callers can attach or
            // replace the export item after the object is built, while all other data comes from
            // the implementation.
            get;
            set;
        }

        /// <summary>
        /// Method to determine if an item needs translation to language.
        /// </summary>
        bool NeedsTranslationToLanguage(int targetLanguageId);

        /// <summary>
        /// Creates an xml string from an XliffSkeleton object.
        /// </summary>
        /// <returns>string</returns>
        string SerializeXliffSkeleton(XliffSkeleton skeleton);

        /// <summary>
        /// Deserializes an xml string to a skeleton object that represents the original property typed localizable object.
        /// </summary>
        void DeserializeXliffSkeleton(XliffSkeleton skeleton);

        /// <summary>
        /// Updates any data that needs updated before import/export.
        /// </summary>
        void UpdateData(int sourceLanguageId);
    }
    
    /// <summary>
    /// Localizable document asset.
    /// </summary>
    public interface ILocalizableDmsAsset : ILocalizable {
        
        /// <summary>
        /// flag to control file behavior when imported
        /// </summary>
        bool CopyFileInsteadOfMove {get; set;}
    }
    
    /// <summary>
    /// Struct for name/value string.
    /// </summary>
    public struct NameValueString {
        
        /// <summary>
        /// Name
        /// </summary>
        public string Name;
        
        /// <summary>
        /// Value
        /// </summary>
        public string Value;
    }
    
    /// <summary>
    /// Struct for noted data.
    /// </summary>
    public struct NoteData {
        
        /// <summary>
        /// Note text.
        /// </summary>
        public string NoteText;
        
        /// <summary>
        /// Author.
        /// </summary>
        public string Author;
        
        /// <summary>
        /// Language id.
        /// </summary>
        public int LanguageId;
    }
    
    /// <summary>
    /// Reference file.
    /// </summary>
    public struct ReferenceFile {
        
        /// <summary>
        /// Filename
        /// </summary>
        public string Filename;
        
        /// <summary>
        /// Type name.
        /// </summary>
        public string TypeName;
        
        /// <summary>
        /// Language id.
        /// </summary>
        public int LanguageId;
    }
}
