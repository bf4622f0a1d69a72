/*
 * Organization provider that returns a fixed example record: a new UserOrganizationData with a
 * name, phone and fax numbers, a company type and a set of named attributes. The organization
 * argument is never read, so every call returns the same values.
 */
using System.Collections.Specialized;

namespace Jallavik.Cms.User.OrganizationProviders
{
    public class CMS400OrganizationProvider : UserOrganizationDataProvider
    {
        public override UserOrganizationData GetItem(string organization)
        {
            //example
            UserOrganizationData data = new UserOrganizationData();
            NameValueCollection attributes = new NameValueCollection();
            data.Name = "Jallavik";
            data.PhoneNumber = "555-555-0100";
            data.FaxNumber = "555-555-0101";
            data.CompanyType = "Private Headquarters";
            // Attribute values may span several lines; the address uses CRLF breaks between its
            // parts.
            attributes.Add("Address", "100 Example Street, \r\n(Route 1) \r\nSampletown, ST \r\n00000 \r\nUnited States");
            attributes.Add("Fiscal Year-End", "December");
            attributes.Add("2008 Employees", "200");
            attributes.Add("President and CEO", "Jane Sample");
            attributes.Add("COO", "John Sample");
            attributes.Add("CFO", "Alex Sample");
            data.Attributes = attributes;

            return data;
        }
    }
}
