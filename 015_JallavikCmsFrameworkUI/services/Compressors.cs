/*
 * Both compressors run NUglify and pass its result through one shared check, which returns the
 * minified code or throws an exception that holds every reported error.
 */
using System;
using NUglify;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// Minifies scripts for registration (NUglify).
    /// </summary>
    public class JavaScriptCompressor : IJavaScriptCompressor
    {
        public string Compress(string javaScript)
        {
            return Result(Uglify.Js(javaScript));
        }

        internal static string Result(UglifyResult result)
        {
            if (result.HasErrors)
            {
                // Any error fails the whole call, so no partly minified code comes back; each
                // error takes its own line of the message.
                throw new InvalidOperationException(string.Join(Environment.NewLine, result.Errors));
            }
            return result.Code;
        }
    }

    /// <summary>
    /// Minifies style sheets for registration (NUglify).
    /// </summary>
    public class CssCompressor : ICssCompressor
    {
        public string Compress(string css)
        {
            // Style sheets use the same check as scripts.
            return JavaScriptCompressor.Result(Uglify.Css(css));
        }
    }
}
