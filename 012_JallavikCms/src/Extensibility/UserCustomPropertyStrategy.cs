/*
 * Declares empty Before and After hooks for deleting, updating and adding a user custom property,
 * each taking a CmsEventArgs. A subclass overrides only the ones it needs, and the compiler
 * supplies a protected parameterless constructor because none is declared.
 */
using System;

using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Handles Jallavik CMS user custom properties events for strategies
    /// </summary>
    public abstract class UserCustomPropertyStrategy : StrategyBase
    {
	    /// <summary>
	    /// Int64 is the same type as long, so the id matches the id type used by the other
	    /// strategies.
	    /// </summary>
	    public virtual void OnBeforeDeleteUserCustomProperty(Int64 id, CmsEventArgs eventArgs) { }
	    public virtual void OnAfterDeleteUserCustomProperty(Int64 id, CmsEventArgs eventArgs) { }

	    public virtual void OnBeforeUpdateUserCustomProperty(UserCustomPropertyData userCustomPropertyData, CmsEventArgs eventArgs) { }
	    public virtual void OnAfterUpdateUserCustomProperty(UserCustomPropertyData userCustomPropertyData, CmsEventArgs eventArgs) { }

	    public virtual void OnBeforeAddUserCustomProperty(UserCustomPropertyData userCustomPropertyData, CmsEventArgs eventArgs) { }
	    public virtual void OnAfterAddUserCustomProperty(UserCustomPropertyData userCustomPropertyData, CmsEventArgs eventArgs) { }
    }
}
