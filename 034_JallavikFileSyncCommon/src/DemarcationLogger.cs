using System;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Marks the start and the end of an area of a sync run in the debug log (STARTED=area and
    /// END=area under the demarcation category), around a using block.
    /// </summary>
    public sealed class DemarcationLogger : IDisposable
    {
        private readonly ProcessArea _area;

        public DemarcationLogger(ProcessArea area)
        {
            _area = area;
            DebugWriter.WriteLine(WriterCategories.Demarcation, "STARTED=" + area);
        }

        public void Dispose()
        {
            DebugWriter.WriteLine(WriterCategories.Demarcation, "END=" + _area);
        }
    }
}
