// Stand-in for the YUI Compressor for .NET (Yahoo.Yui.Compressor), which no registry serves here:
// JavaScriptCompressor.Compress minifies a script by handing it to the served NUglify package.
using System;
using NUglify;

namespace Yahoo.Yui.Compressor
{
    /// <summary>Minifies JavaScript source.</summary>
    public class JavaScriptCompressor
    {
        /// <summary>Returns the minified script; a script that does not parse throws.</summary>
        public string Compress(string source)
        {
            UglifyResult result = Uglify.Js(source);
            if (result.HasErrors)
            {
                throw new InvalidOperationException(string.Join(Environment.NewLine, result.Errors));
            }
            return result.Code;
        }
    }
}
