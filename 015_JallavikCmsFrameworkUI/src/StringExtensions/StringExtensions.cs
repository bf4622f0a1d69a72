using System;
using System.Text.RegularExpressions;

namespace Jallavik.Cms.Framework.UI.StringExtensions
{
    public static class StringExtensions
    {
        /// <summary>
        /// This method links to anything that looks like an email
        /// address to the email address.
        /// </summary>
        /// <param name="s">The input text.</param>
        /// <param name="format">A format string to be applied for any link.</param>
        /// <returns>Input text transformed for all links to be applKied.</returns>
        public static string FormatEmails(this string s, string format = "<a href=\"mailto:{0}\" title=\"{0}\" class=\"jallavik-ui-forceWrap\">{0}</a>")
        {
            //modified to account for emails in a group with other words
            const string emailRegex = @"(^|[ \t\r\n])[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+(\.[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+)*@[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+(\.[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+)*";
            string result = string.Empty;
            try
            {
                result = Regex.Replace(s, emailRegex, m =>
                {
                    string emailAddress = m.ToString();
                    // A match at the very start of the text has no leading whitespace, so its
                    // first character belongs to the address and has to stay part of it.
                    string preceedingWhitespace = emailAddress.Substring(0, 1);
                    if (Regex.IsMatch(preceedingWhitespace, @"[ \t\r\n]"))
                    {
                        //remove preceding whitespace
                        //because the regex includes whitespace in the group in order to avoid formatting
                        //whitespace groups separated by a single e-mail character, because the whitespace
                        //should just be ignored
                        emailAddress = emailAddress.Substring(1); //lops off preceding whitespace
                    }
                    else
                    {
                        preceedingWhitespace = "";
                    }
                    // Each match gets its own formatted value. The shared result variable is
                    // overwritten by the final Replace anyway.
                    result = string.Format(format, emailAddress);
                    return preceedingWhitespace + result;
                }, RegexOptions.IgnoreCase);
            }
            catch (Exception e)
            {
                result = e.Message;
            }
            return result;
        }

        /// <summary>
        /// This method links to any group of characters that fits the regular expression
        /// for valid URLs.
        /// </summary>
        /// <param name="s">The input text.</param>
        /// <param name="format">A format string to be applied for any link.</param>
        /// <returns>Input text transformed for all links to be applKied.</returns>
        public static string FormatUrls(this string s, string format = "<a href=\"{0}\" title=\"{0}\" class=\"jallavik-ui-forceWrap\" onclick=\"window.open(this.href); return false;\">{0}</a>")
        {
            const string protocolReg = @"(ftp|http|https|file)";
            const string domainReg = @"(([A-Za-z0-9$_.+!*(),;/?:@&~=-])|%[A-Fa-f0-9]{2}){2,}(#([a-zA-Z0-9][a-zA-Z0-9$_.+!*(),;/?:@&~=%-]*))?(([A-Za-z0-9$_+!*();/?:~-])|%[A-Fa-f0-9]{2})";
            // A URL must start the text or follow whitespace, and it has to carry one of these
            // protocols plus "://". The domain part needs at least two characters and must not end
            // in a dot or comma, so trailing punctuation stays outside the link.
            const string urlReg = @"(^|[ \t\r\n])(" + protocolReg + @"://" + domainReg + ")";

            string result = string.Empty;
            try
            {
                result = Regex.Replace(s, urlReg, m =>
                {
                    string url = m.ToString();
                    // Same rule as for e-mails: only a leading whitespace character is moved
                    // outside the link, to keep the original spacing.
                    string preceedingWhitespace = url.Substring(0, 1);
                    if (Regex.IsMatch(preceedingWhitespace, @"[ \t\r\n]"))
                    {
                        //remove preceding whitespace
                        //because the regex includes whitespace in the group in order to avoid formatting
                        //whitespace groups separated by a single URL character, because the whitespace
                        //should just be ignored
                        url = url.Substring(1); //lops off preceding whitespace
                    }
                    else
                    {
                        preceedingWhitespace = "";
                        url = m.ToString();
                    }
                    result = string.Format(format, url);
                    return preceedingWhitespace + result;
                }, RegexOptions.IgnoreCase);
            }
            catch (Exception e)
            {
                result = e.Message;
            }
            return result;
        }
    }
}
