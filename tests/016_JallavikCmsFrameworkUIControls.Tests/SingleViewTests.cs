/*
 * Checks that UpdateDataItem, reached through a small SingleView subclass, copies the dictionary's
 * values onto the item's properties by name. It leaves a property alone when its value is an empty
 * string.
 */
using System.Collections.Specialized;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.Tests
{
    public class SingleViewTests
    {
        public enum Kind { Page, Post }

        public class Item
        {
            public string Title { get; set; }
            public int Count { get; set; }
            public Kind Kind { get; set; }
        }

        /// <summary>
        /// View exists only so the test can call the protected UpdateDataItem.
        /// </summary>
        private class View : SingleView
        {
            public void Apply(object dataItem, IOrderedDictionary values)
            {
                this.UpdateDataItem(dataItem, values);
            }
        }

        /// <summary>
        /// A field the user left empty keeps the item's value; the other fields take the new ones.
        /// </summary>
        [Fact]
        public void EmptyFieldsKeepTheItemsValues()
        {
            var item = new Item { Title = "Old", Count = 5, Kind = Kind.Post };
            // The empty strings go to an int and an enum property, so the asserts on 5 and Post
            // show they were kept, not converted.
            var values = new OrderedDictionary { { "Title", "New" }, { "Count", "" }, { "Kind", "" } };

            new View().Apply(item, values);

            Assert.Equal("New", item.Title);
            Assert.Equal(5, item.Count);
            Assert.Equal(Kind.Post, item.Kind);
        }
    }
}
