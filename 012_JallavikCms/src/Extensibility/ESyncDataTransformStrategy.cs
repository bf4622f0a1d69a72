namespace Jallavik.Cms.Extensibility
{
    using System.Data;
    using System.ServiceModel;

    using Jallavik.Cms.CoreService;

    /// <summary>
    /// Links CMS eSync Data Transformation events into your service code.
    /// Overriding a method from this class is equivalent to subscribing to an event.
    /// </summary>
    public abstract class ESyncDataTransformStrategy : StrategyBase
    {
        /// <summary>
        /// Protected so that only subclasses can be instantiated.
        /// </summary>
        protected ESyncDataTransformStrategy()
        {
        }

        /// <summary>
        /// Handling the Data Row selected
        /// </summary>
        /// <param name="disconnectedRow">DataRow.</param>
        /// <param name="context">Context for Handler.</param>
        public virtual void OnAfterDataRowSelected(DataRow disconnectedRow, SyncDataTransformContext context)
        { }
    }
}
