/*
 * RelationshipToken is a nullable Guid, so an implementer may leave it unset, unlike the two
 * connection strings.
 */
#pragma warning disable 1591

namespace Jallavik.FileSync.Common
{
	using System;
	using System.ComponentModel.DataAnnotations;
	using System.Data.Common;
	using System.Xml.Serialization;
	

	public interface ISyncRelationDetail
	{
		string ConnectionInfo { get; set; }
		string RemoteConnectionInfo { get; set; }
		Guid? RelationshipToken { get; set; }
	}
}


#pragma warning restore 1591
