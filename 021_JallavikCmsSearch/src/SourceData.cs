/*
 * Holds a source's name, type and start addresses; Type starts as None and StartAddresses starts
 * as null.
 */
namespace Jallavik.Cms.Search
{
    public class SourceData
    {
        public SourceData()
        {
            this.Type = SourceDataType.None;
        }

        public string Name { get; set; }
        public SourceDataType Type { get; set; }
        public System.Collections.Generic.List<string> StartAddresses { get; set; }
    }
}
