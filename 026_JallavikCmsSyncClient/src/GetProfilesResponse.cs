/*
 * Serializable response carrying profiles that are not verified; the constructor starts the list
 * empty rather than null.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Sync.Client
{
	[Serializable]
	[DataContract]
	public class GetProfilesResponse
	{
		public GetProfilesResponse()
		{
			this.UnVerifiedProfiles = new List<Profile>();
		}

		[DataMember]
		public List<Profile> UnVerifiedProfiles { get; set; }
	}
}
