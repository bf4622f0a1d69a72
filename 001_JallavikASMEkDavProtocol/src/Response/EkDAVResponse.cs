/*
 * Base result returned by item operations: a status code, its text and an item id, where
 * subclasses pass -1 when no item applies.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class EkDAVResponse
    {
        protected long m_id;
        protected int m_code;
        protected string m_description;

        public EkDAVResponse(int code, string description, long id)
        {
            m_code = code;
            m_description = description;
            m_id = id;
        }

        public int Code
        {
            get { return m_code; }
        }

        public string Description
        {
            get { return m_description; }
        }

        public bool IsSuccess
        {
            // Integer division makes every 2xx code a success: 207 / 100 is 2, but 412 / 100 is 4.
            get { return m_code / 100 == 2; }
        }

        public long ID
        {
            get { return m_id; }
            set { m_id = value; }
        }
    }
}
