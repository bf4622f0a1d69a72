/*
 * Four relationship states; None is the zero and default value.
 */
using Jallavik.Cloud.Common;
using Jallavik.Sync.Entities;
using System.ServiceModel;

namespace Jallavik.Cms.Sync.Client
{
	public enum RelationshipState
	{
		None,
		Existing,
		New,
		Resurrected
	}
}
