using System.Collections.Generic;
using System.Web;
using System.Xml;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a PROPPATCH request: sets and removes the item's properties as the
    /// propertyupdate body lists them, all or none, and answers with each property's status.
    /// </summary>
    internal class EkDavPropPatch : EkDav
    {
        public EkDavPropPatch(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            IEkFolderPathItem item = GetFolderPathItem(UrlFragment());
            CheckFolderPathItem(item);

            XmlDocument body = ReadXmlBody();
            XmlNamespaceManager xmlnsmgr = body == null ? null : DavNamespace(body);
            if (body == null || body.SelectSingleNode("/d:propertyupdate", xmlnsmgr) == null)
            {
                throw new EkDavProtocolException(400, "Bad Request");
            }

            Property[] setProps = ReadProperties(body.SelectNodes("/d:propertyupdate/d:set/d:prop/*", xmlnsmgr), true);
            Property[] delProps = ReadProperties(body.SelectNodes("/d:propertyupdate/d:remove/d:prop/*", xmlnsmgr), false);

            EkDAVResponse result = item.UpdateProperties(setProps, delProps);
            if (result == null || !result.IsSuccess)
            {
                WriteStatus(result);
                return;
            }

            // An item may answer for each property; otherwise its one answer holds for all.
            Dictionary<string, EkDAVResponse> answers = new Dictionary<string, EkDAVResponse>();
            MultipropResponse multiprop = result as MultipropResponse;
            if (multiprop != null)
            {
                foreach (PropResponse propResponse in multiprop.Responses)
                {
                    answers[propResponse.PropNamespace + propResponse.PropName] = propResponse.Response;
                }
            }

            CreateXmlWriter();
            xmlWriter.WriteStartElement("response", davHeader);
            xmlWriter.WriteElementString("href", davHeader, HttpUtility.UrlPathEncode(CompleteUri(item)));

            List<Property> all = new List<Property>(setProps);
            all.AddRange(delProps);
            foreach (Property property in all)
            {
                EkDAVResponse answer;
                if (!answers.TryGetValue(property.Namespace + property.Name, out answer))
                {
                    answer = multiprop != null ? new OkResponse(-1) : result;
                }

                xmlWriter.WriteStartElement("propstat", davHeader);
                xmlWriter.WriteStartElement("prop", davHeader);
                xmlWriter.WriteElementString(property.Name, property.Namespace, "");
                xmlWriter.WriteEndElement();
                WriteStatus(answer.Code, answer.Description);
                xmlWriter.WriteEndElement();
            }

            xmlWriter.WriteEndElement();
            WriteResponseEndElement();
        }

        private static Property[] ReadProperties(XmlNodeList nodes, bool withValue)
        {
            List<Property> properties = new List<Property>();
            foreach (XmlNode node in nodes)
            {
                Property property = new Property();
                property.Name = node.LocalName;
                property.Namespace = node.NamespaceURI;
                property.Value = withValue ? node.InnerText : null;
                properties.Add(property);
            }
            return properties.ToArray();
        }
    }
}
