namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// The request methods the DAV server carries out; EkBaseDavCore maps each HTTP method name
    /// to one of these and hands the request to its handler.
    /// </summary>
    internal enum EkDavMethod
    {
        Options,
        PropFind,
        PropPatch,
        Get,
        Head,
        Put,
        Mkcol,
        Delete,
        Copy,
        Move,
        Lock,
        Unlock,
        Post
    }
}
