namespace Jallavik.Cms.Framework.UI.Registration.Css
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web.UI;

    internal class AggregatedCssControl : JallavikCssControl
    {
        List<string> _ids;

        private AggregatedCssControl()
        {
            _ids = new List<string>();
        }

        private string GetPath()
        {
            return CssResolver.HandlerPath + string.Join("+", _ids.ToArray());
        }

        public static JallavikCssControl Create(string path, string media, bool minify)
        {
            var c = new AggregatedCssControl();
            c.TagName = "link";
            c.Attributes.Add("rel", "stylesheet");
            c.Attributes.Add("type", "text/css");

            if (!String.IsNullOrEmpty(media)) { c.Attributes.Add("media", media); }

            c.Append(path, media, minify, true);
            return c;
        }

        /// <summary>
        /// Without minify, the first file is linked directly. Later files go into nested link
        /// controls, each holding one file, so they are not combined.
        /// </summary>
        public override void Append(string path, string media, bool minify, bool aggregate)
        {
            // too much to aggregate and the length is exceeded
            if (IsURLLengthExceeded || !aggregate)
            {
                base.Append(path, media, minify, aggregate);
                return;
            }
            var id = RegisterUtilities.GetId(path);

            _ids.Add(id);
            if (minify)
            {
                // Attributes.Add replaces the href on each call, so it always lists every id added
                // so far.
                this.Attributes.Add("href", GetPath());
            }
            else if(_ids.Count <= 1)
            {
                //if this is the first file, just call append it...
                //load css directly into the page...
                this.Attributes.Add("href", path);
            }
            else
            {
                // more than one... recreate the css and add as a new file.
                var c = new AggregatedCssControl();
                c.TagName = "link";
                c.Attributes.Add("rel", "stylesheet");
                c.Attributes.Add("type", "text/css");

                if (!String.IsNullOrEmpty(media)) { c.Attributes.Add("media", media); }

                c.Append(path, media, minify, true);

                this.Controls.Add(c);
            }
        }

        public override bool IsURLLengthExceeded
        {

            get { return GetPath().Length > 2000; }
        }

        /// <summary>
        /// Unlike Append, this ignores the aggregate flag.
        /// </summary>
        public override void Prepend(string path, string media, bool minify, bool aggregate)
        {
            // too much to aggregate and the length is exceeded
            if (IsURLLengthExceeded)
            {
                base.Prepend(path, media, minify, aggregate);
                return;
            }



            // cache the item to the page
            var id = RegisterUtilities.GetId(path);
            JallavikCssControl.CacheCss(this, id, minify);

            // add to front
            _ids.Insert(0, id);
            this.Attributes.Add("href", GetPath());
        }
    }
}
