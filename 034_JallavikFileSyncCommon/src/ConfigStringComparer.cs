/*
 * Compares two config strings case-insensitively after trimming; two nulls are equal, but null
 * never equals a non-null string.
 */
using System;

namespace Jallavik.FileSync.Common
{
  public static class ConfigStringComparer
  {
    public static bool AreEqual(string text1, string text2)
    {
      if (text1 == text2)
        return true;

      if ((text1 != null) && (text2 != null))
      {
        if (0 == String.Compare(text1.Trim(), text2.Trim(), true))
        {
          return true;
        }
      }

      return false;
    }
  }
}
