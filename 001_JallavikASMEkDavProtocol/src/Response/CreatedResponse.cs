/*
 * Fixed 201 Created result carrying the id of the created item.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class CreatedResponse : EkDAVResponse
    {
        public CreatedResponse(long id) :
            base(201, "Created", id)
        { }
    }
}
