/*
 * Plain serializable record pairing a Guid identifier with a start address and virtual directory.
 */
using System;

namespace Jallavik.Cms.Search
{
    [Serializable]
    public class IntegratedSearchMappingData
    {
        public Guid Id { get; set; }

        public string StartAddress { get; set; }

        public string VirtualDirectory { get; set; }
    }
}
