/*
 * Where validation runs: on both client and server, only on the client, or only on the server.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    public enum ValidationMode
    {
        Both,
        OnlyClient,
        OnlyServer
    }
}
