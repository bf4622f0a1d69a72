/*
 * Name, namespace and value of one item property, held as plain fields.
 */
namespace Jallavik.ASM.EkDavProtocol.Server
{
    public struct Property
    {
        public string Name;
        public string Namespace;
        public string Value;
    }
}
