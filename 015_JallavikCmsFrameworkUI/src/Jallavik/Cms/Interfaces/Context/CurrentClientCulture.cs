/*
 * Captures the current thread's culture when it is constructed. It exposes that culture's names
 * and LCID, plus date/time and number format wrappers built on the same CultureInfo.
 */
using System.Threading;
using System.Globalization;

namespace Jallavik.Cms.Interfaces.Context
{
    public class CurrentClientCulture
    {
        CultureInfo cultureInfo;
        public DateTimeFormat DateTimeFormat;
        public NumberFormat NumberFormat;

        public CurrentClientCulture()
        {
            // The culture is read only here, so a later change to the thread's culture does not
            // affect an existing instance.
            cultureInfo = Thread.CurrentThread.CurrentCulture;

            DateTimeFormat = new DateTimeFormat(cultureInfo);
            NumberFormat = new NumberFormat(cultureInfo);

        }

        public string DisplayName
        {
            get { return cultureInfo.DisplayName; }
        }

        public string EnglishName
        {
            get { return cultureInfo.EnglishName; }
        }

        public int LCID
        {
            get { return cultureInfo.LCID; }
        }

        public string Name
        {
            get { return cultureInfo.Name; }
        }

        public string NativeName
        {
            get { return cultureInfo.NativeName; }
        }

    }
}
