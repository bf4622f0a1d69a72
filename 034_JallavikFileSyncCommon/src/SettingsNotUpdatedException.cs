/*
 * An internal ApplicationException subtype that adds no message, data or behaviour.
 */
using System;

namespace Jallavik.FileSync.Common
{
    class SettingsNotUpdatedException : ApplicationException 
    {
        public SettingsNotUpdatedException() { }
    }
}
