/*
 * An internal ApplicationException subtype with no message or data of its own.
 */
using System;

namespace Jallavik.FileSync.Common
{
    class SettingsNotFoundException : ApplicationException 
    {
        public SettingsNotFoundException() { }
    }
}
