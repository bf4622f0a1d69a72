/*
 * Transforms a string character by character with a repeating key, shifting letters and digits
 * within a 62-symbol alphabet and leaving every other character as it is. The same method encodes,
 * or with bEncrypt false reverses that encoding. The configuration validator uses the reverse
 * direction on the SMTP password it reads from web.config.
 */
using System.Globalization;
using System.Text;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    internal class ConfigEncoding
    {
        internal static string EncodeString(bool bEncrypt, string szText)
        {
            //============================================
            // Local variables
            //============================================
            int[] nKeyCode = new int[0];
            int[] nSourceCode = new int[0];
            int nL;
            long nI;
            bool bSkip;
            string szKeyword = "";
            string szWork = "";

            //============================================
            // Make"szKeyword"
            //============================================
            for (nI = 1; nI < (szText.Length / "Centipede".Length + 2); nI++)
            {
                // Appends the key word len/9 + 1 times, which always yields at least as many
                // characters as szText: for 10 characters, 10/9 = 1, so two copies (18 characters)
                // are built.
                szKeyword += "Centipede";
            }
            // Key codes are cut to the text length, so text position i pairs with key character i
            // mod 9; an empty text gives empty arrays and an empty result.
            nKeyCode = new int[szKeyword.Substring(0, szText.Length).Length];

            for (nI = 0; nI < szKeyword.Substring(0, szText.Length).Length; nI++)
            {
                nKeyCode[nI] = CSharpAsc(System.Convert.ToChar(szKeyword.Substring(System.Convert.ToInt32(nI), 1)));
            }

            nSourceCode = new int[szText.Length];

            for (nI = 0; nI < szText.Length; nI++)
            {
                nSourceCode[nI] = CSharpAsc(System.Convert.ToChar(szText.Substring(System.Convert.ToInt32(nI), 1)));
            }

            //============================================
            // Converting process
            //============================================
            for (nI = 0; nI < nSourceCode.Length; nI++)
            {
                bSkip = false;
                // Digits map to 0-9, upper-case letters to 10-35 and lower-case letters to 36-61;
                // any other character is skipped and copied through unchanged.
                nL = nSourceCode[nI];

                //----------------------------------------
                // Make object number
                //----------------------------------------
                if (nL >= CSharpAsc('0') && nL <= CSharpAsc('9'))
                {
                    nL -= CSharpAsc('0');
                }
                else
                {
                    if (nL >= CSharpAsc('A') && nL <= CSharpAsc('Z'))
                    {
                        nL = (nL - CSharpAsc('A')) + 10;
                    }
                    else
                    {
                        if (nL >= CSharpAsc('a') && nL <= CSharpAsc('z'))
                        {
                            nL = (nL - CSharpAsc('a')) + 36;
                        }
                        else
                        {
                            bSkip = true;
                        }
                    }
                }

                if (!bSkip)
                {
                    //------------------------------------
                    // Encryption
                    //------------------------------------
                    if (bEncrypt)
                    {
                        // Encoding adds the key code; decoding adds 124 (two times 62) minus it,
                        // so the sum stays non-negative before the modulo. Taking 'C' as 67, '5'
                        // encodes to (5 + 67) % 62 = 10, which is 'A', and 'A' decodes to (10 +
                        // 124 - 67) % 62 = 5.
                        nL += nKeyCode[nI];
                    }
                    else
                    {
                        //----------------------------------------
                        // Decoding
                        //----------------------------------------
                        nL = nL + 124 - nKeyCode[nI];
                    }

                    //----------------------------------------
                    // Take remainder
                    //----------------------------------------
                    nL %= 62;

                    //----------------------------------------
                    // Convert number to character
                    //----------------------------------------
                    if (nL >= 36)
                    {
                        // Reverses the mapping above, turning 0-61 back into a digit or letter.
                        nSourceCode[nI] = nL - 36 + CSharpAsc('a');
                    }
                    else
                    {
                        if (nL >= 10)
                        {
                            nSourceCode[nI] = nL - 10 + CSharpAsc('A');
                        }
                        else
                        {
                            nSourceCode[nI] = nL + CSharpAsc('0');
                        }
                    }
                }
            }

            for (nI = 0; nI < nSourceCode.Length; nI++)
            {
                szWork += System.Convert.ToChar(nSourceCode[nI]);
            }

            return szWork;
        }

        internal static int CSharpAsc(char ch)
        {
            // Returns the first byte of the character in the current culture's ANSI code page, so
            // codes for characters outside the common ASCII range depend on that code page.
            return Encoding.GetEncoding(CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetBytes(new char[] { ch })[0];
        }
    }
}
