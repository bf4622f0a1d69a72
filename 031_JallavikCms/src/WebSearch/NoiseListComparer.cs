using System;
using System.Collections.Generic;
using Jallavik.Cms;

namespace Jallavik.Cms.WebSearch
{
    #region NoiseListComparer class VERSION 7.5
    class NoiseListComparer : IComparer<string>
    {

        public int Compare(string x, string y)
        {
            if (x == null)
                return -1;

            if (y == null)
                return 1;

            int retval = x.CompareTo(y);
            if (retval != 0)
            {
                // If the strings are not of equal length and one string is the leading substring of the other, then the the longer string is
                //considered the greater string.
                return retval;
            }
            else
            {
                return retval;
            }

        }
    }
    #endregion

}
