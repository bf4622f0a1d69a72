/*
 * Holds one stored localization record: the object's type, id and language, a do-not-translate
 * flag, and the source language with its timestamps. It has no behaviour; the public constructor
 * sets every field at once.
 */
using System;

namespace Jallavik.Cms.Localization
{
    [Serializable]
    public class LocalizationObjectData
    {
        #region Constructors
        public LocalizationObjectData(long id, int objectType, long objectId, int objectLanguage,
           bool doNotTranslate, DateTime readyForTranslation, int sourceLanguage, DateTime sourceDateModified)
        {
            this.Id = id;
            this.ObjectType = objectType;
            this.ObjectId = objectId;
            this.ObjectLanguage = objectLanguage;
            this.DoNotTranslate = doNotTranslate;
            this.ReadyForTranslation = readyForTranslation;
            this.SourceLanguage = sourceLanguage;
            this.SourceDateModified = sourceDateModified;
        }
        /// <summary>
        /// Protected, so only derived types can create an instance with every field at its default,
        /// where both DateTime values are DateTime.MinValue.
        /// </summary>
        protected LocalizationObjectData()
        {
        }
        #endregion

        #region Helper Properties
        public long Id { get; set; }
        public int ObjectType { get; set; }
        public long ObjectId { get; set; }
        public int ObjectLanguage { get; set; }
        public bool DoNotTranslate { get; set; }
        public DateTime ReadyForTranslation { get; set; }
        public int SourceLanguage { get; set; }
        public DateTime SourceDateModified { get; set; }
        #endregion
    }
}
