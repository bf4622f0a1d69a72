/*
 * Long constants 1 to 4; as const values they are copied into calling assemblies at compile time.
 */
namespace Jallavik.Cms.Content
{
    public static class ExternalTypeId
    {
        public const long DxHSharePoint = 1;
        public const long DxHSalesforce = 2;
        public const long DxHMarketo = 3;
        public const long DxHMicrosoftCrm = 4;
    }
}
