/*
 * A recursive menu node with name, link, click script and child items; a new node starts enabled
 * with an empty child list.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.PageBuilder.UX
{
    public class UXMenuItem
    {
        public string Name { get; set; }
        public string Href { get; set; }
        public string OnClick { get; set; }
        public bool Enabled { get; set; }
	    public List<UXMenuItem> Items { get; set; }
        public UXMenuItem() { Items = new List<UXMenuItem>();
                              Enabled = true;
        }
    }
}
