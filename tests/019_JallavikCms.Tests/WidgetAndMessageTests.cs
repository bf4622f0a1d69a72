/*
 * Checks three things: widget settings survive an XML round trip through dataStore, the cached
 * serializer factory keys on the root element name as well as the type, and message templates
 * replace every @token@ with the matching data entry.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using System.Xml.Serialization;
using Jallavik.Cms.Messaging.MessageFormatting;
using Jallavik.Cms.Widget;
using Jallavik.Cms.Widget.Serialization;
using Xunit;

namespace Jallavik.Cms.Tests
{
    [Collection("ObjectFactory")]
    public class WidgetAndMessageTests
    {
        [Fact]
        public void WidgetSettingsRoundTripThroughPBXmlSerializer()
        {
            var settings = new List<dataStore>
            {
                new dataStore { Property = "Title", Value = "News", Type = typeof(string) },
                new dataStore { Property = "PageSize", Value = 25, Type = typeof(int) },
                new dataStore { Property = "Since", Value = new DateTime(2020, 5, 17), Type = typeof(DateTime) },
            };

            string xml = dataStore.Serialize(settings);
            // Deserialize is given the value types, so each Value comes back as its own type (int
            // 25 rather than the text "25") and Type is restored as well.
            List<dataStore> read = dataStore.Deserialize(xml, new[] { typeof(string), typeof(int), typeof(DateTime) });

            Assert.Equal(3, read.Count);
            Assert.Equal("Title", read[0].Property);
            Assert.Equal("News", read[0].Value);
            Assert.Equal(25, read[1].Value);
            Assert.Equal(new DateTime(2020, 5, 17), read[2].Value);
            Assert.Equal(typeof(int), read[1].Type);
        }

        [Fact]
        public void SerializersDifferingOnlyInTheRootNameWriteTheirOwnRoot()
        {
            // This call, for root "titles", only puts a serializer for List<string> into the
            // cache. If the cache ignored the root, the next call would return that serializer and
            // the written root would be "titles".
            PBXmlSerializer.GetXmlSerializer(typeof(List<string>), null, new Type[] { }, new XmlRootAttribute("titles"), null);
            XmlSerializer serializer = PBXmlSerializer.GetXmlSerializer(typeof(List<string>), null, new Type[] { }, new XmlRootAttribute("tags"), null);

            var text = new StringWriter();
            serializer.Serialize(text, new List<string> { "news" });

            Assert.Equal("tags", XDocument.Parse(text.ToString()).Root.Name.LocalName);
        }

        [Fact]
        public void MessageTemplateProcessorFillsEveryToken()
        {
            var data = new MessageTemplateData();
            data["User.DisplayName"] = "Ann";
            data["Order.Total"] = "$5.00";

            // Token names match regardless of case, since "@user.displayname@" is filled from
            // "User.DisplayName". A token used twice is filled both times.
            string message = MessageTemplateProcessor.Process(data, "Dear @user.displayname@, your total is @Order.Total@. Bye @User.DisplayName@");

            Assert.Equal("Dear Ann, your total is $5.00. Bye Ann", message);
        }
    }
}
