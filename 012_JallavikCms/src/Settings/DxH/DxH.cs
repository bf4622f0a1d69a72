namespace Jallavik.Cms.Settings.DxH
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Keys for filtering connection criteria. Add members only at the end so existing ordinal
    /// values stay stable.
    /// </summary>
    public enum DxHConnectionProperty
    {
        Id,
        AdapterName,
        ConnectionName,
        EndPoint,
        CreateDate,
        ModifiedDate,
        SupportedObjectDefinitionIdList,
        // Another name callers use for the same property.
        ID = Id
    }

    /// <summary>
    /// Keys for user connection criteria. This type is a known type of the user connection service,
    /// so it can travel on the wire; add members only at the end.
    /// </summary>
    public enum DxHUserConnectionProperty
    {
        Id,
        VisitorId,
        ConnectorName,
        ConnectorObjectName,
        ConnectionName,
        ExternalUserKey
    }

    /// <summary>
    /// Keys for links between site objects and external objects. Add members only at the end.
    /// </summary>
    public enum DxhCmsObjectMapProperty
    {
        MappingId,
        ObjectType,
        ObjectId,
        LanguageId,
        ExternalObjectId,
        // The form manager's name for the external object a link names (empty for a form's own link).
        Title = ExternalObjectId
    }

    /// <summary>
    /// Keys for object map criteria. Add members only at the end so existing ordinal values stay
    /// stable.
    /// </summary>
    public enum DxhObjectMapProperty
    {
        Id,
        Title,
        Adapter,
        Connection,
        SourceObjectDefinitionId,
        SourceObjectDefinition,
        TargetObjectDefinitionId,
        TargetObjectDefinition,
        MappingTaskId,
        DateCreated,
        WorkFlowId,
        WorkFlowName,
        // Other names callers use for the same properties.
        ID = Id,
        WorkflowId = WorkFlowId
    }
}
