/*
 * Subclasses EkDataAccess without adding members, handing the request information straight to the
 * base constructor.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.ASM.BrameRia
{
    internal class DavHandlerDataAccess : Jallavik.Cms.DataIO.EkDataAccess
    {
        public DavHandlerDataAccess(EkRequestInformation requestInfo)
            : base(requestInfo)
        {
        }
    }
}
