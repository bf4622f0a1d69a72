/*
 * Implements IHttpModule with an empty Init and Dispose, so registering it hooks no events and
 * changes no request.
 */
using System.Web;
using System.Security.Cryptography;
using System.Security.Principal;

namespace Jallavik.ASM.BrameRia.Security
{
	public class DigestAuthenticationModule : IHttpModule
    {        
		public virtual void Dispose() 
		{ 
		}
        
		public virtual void Init(HttpApplication context) 
		{ 
		}
	}
}
