/*
 * Serializable suggestion types: an immutable string wrapper for a similarity vector, and a title,
 * URL and summary record for a suggested result.
 */
using System;
using Jallavik.Cms.Framework.UI.Search.Models;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class SimilarityVector
    {
        public SimilarityVector()
        {
            this.Data = String.Empty;
        }

        public SimilarityVector(string data)
        {
            this.Data = data;
        }

        /// <summary>
        /// The private setter fixes Data at construction; the parameterless constructor and Empty
        /// both use String.Empty.
        /// </summary>
        public string Data { get; private set; }

        public static readonly SimilarityVector Empty = new SimilarityVector();
    }

    [Serializable]
    public class SuggestedResultData
    {
        public string Title { get; set; }
        public string Url { get; set; }
        public string Summary { get; set; }
    }
}
