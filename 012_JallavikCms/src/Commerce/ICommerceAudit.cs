namespace Jallavik.Cms.Commerce
{
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms;
    using CmsCommon = Jallavik.Cms.Common;

    /// <summary>
    /// An interface for managing <see cref="CommerceAuditData"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to access commerce audit log events.</para>
    /// <para><see cref="CommerceAudit"/> is the concrete implementation of this interface.</para>
    /// </remarks>
    /// <seealso cref="CommerceAudit"/>
    public interface ICommerceAudit : ICmsObject
    {  
        /// <summary>
        /// Gets an <see cref="CommerceAuditData"/> resource.
        /// </summary>
        /// <param name="id">The <c>Id</c> of the <see cref="CommerceAuditData"/>.</param>
        /// <returns>The <see cref="CommerceAuditData"/> matching the <paramref name="id"/>.</returns>
        CommerceAuditData GetItem(long id);

        /// <summary>
        /// Gets a list of <see cref="CommerceAuditData"/> resources.
        /// </summary>
        /// <param name="criteria">The filter and sort criteria defining the set of <see cref="CommerceAuditData"/> to be returned.</param>
        /// <returns>A list of <see cref="CommerceAuditData"/> resources matching the <paramref name="criteria"/>.</returns>
        List<CommerceAuditData> GetList(CmsCommon.Criteria<CommerceAuditProperty> criteria);
    }
}
