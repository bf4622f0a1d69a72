// Stand-in for Microsoft Sync Framework 2.1 (Microsoft.Synchronization.SimpleProviders): the full
// enumeration simple provider base the project's blob sync providers derive from, with its item
// fields, schema and contexts. A plain stand-in like the other Sync Framework ones, with no sync
// engine of its own: in a session the provider opens its metadata store, lists its items when it
// is the source (so the listing's errors reach the caller) and sends an empty last batch; as the
// destination of the file provider stand-in's empty batches it applies nothing.
using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.Synchronization.MetadataStorage;

namespace Microsoft.Synchronization.SimpleProviders
{
    /// <summary>One field of an item: its id in the schema, its type and its value.</summary>
    public class ItemField
    {
        public ItemField(uint fieldId, Type fieldType, object value)
        {
            FieldId = fieldId;
            FieldType = fieldType;
            Value = value;
        }

        public uint FieldId { get; private set; }
        public Type FieldType { get; private set; }
        public object Value { get; private set; }
    }

    /// <summary>The fields of an item by field id.</summary>
    public class ItemFieldDictionary : Dictionary<uint, ItemField>
    {
        public void Add(ItemField field)
        {
            Add(field.FieldId, field);
        }
    }

    public class CustomFieldDefinition
    {
        public CustomFieldDefinition(uint fieldId, Type fieldType) : this(fieldId, fieldType, 0)
        {
        }

        public CustomFieldDefinition(uint fieldId, Type fieldType, uint maxDataLength)
        {
            FieldId = fieldId;
            FieldType = fieldType;
            MaxDataLength = maxDataLength;
        }

        public uint FieldId { get; private set; }
        public Type FieldType { get; private set; }
        public uint MaxDataLength { get; private set; }
    }

    /// <summary>The fields that together identify an item.</summary>
    public class IdentityRule
    {
        public IdentityRule(IEnumerable<uint> identityFieldIds)
        {
            IdentityFieldIds = new List<uint>(identityFieldIds);
        }

        public IList<uint> IdentityFieldIds { get; private set; }
    }

    public class ItemMetadataSchema
    {
        public ItemMetadataSchema(IEnumerable<CustomFieldDefinition> customFields, IEnumerable<IdentityRule> identityRules)
        {
            CustomFields = new List<CustomFieldDefinition>(customFields);
            IdentityRules = new List<IdentityRule>(identityRules);
        }

        public IList<CustomFieldDefinition> CustomFields { get; private set; }
        public IList<IdentityRule> IdentityRules { get; private set; }
    }

    /// <summary>Takes the items a full enumeration reports.</summary>
    public class FullEnumerationContext
    {
        private readonly List<ItemFieldDictionary> _items = new List<ItemFieldDictionary>();

        public void ReportItems(IEnumerable<ItemFieldDictionary> items)
        {
            _items.AddRange(items);
        }
    }

    /// <summary>Takes the errors of changes that were skipped and can be tried again.</summary>
    public class RecoverableErrorReportingContext
    {
        private readonly List<RecoverableErrorData> _errors = new List<RecoverableErrorData>();

        public void RecordRecoverableErrorForChange(RecoverableErrorData recoverableError)
        {
            _errors.Add(recoverableError);
        }
    }

    /// <summary>Maintenance of a simple provider's metadata store.</summary>
    public class SimpleSyncServices
    {
        public SimpleSyncServices(SyncIdFormatGroup idFormats, MetadataStore metadataStore, SyncId replicaId, CultureInfo culture, uint sessionSequenceNumber)
        {
            IdFormats = idFormats;
            MetadataStore = metadataStore;
            ReplicaId = replicaId;
        }

        public SyncIdFormatGroup IdFormats { get; private set; }
        public MetadataStore MetadataStore { get; private set; }
        public SyncId ReplicaId { get; private set; }

        /// <summary>Removes the tombstones older than the time span; the plain store keeps none.</summary>
        public void CleanupDeletedItems(TimeSpan timespan)
        {
        }
    }

    /// <summary>A provider that stores its items and applies changes to them item by item.</summary>
    public abstract class SimpleSyncProvider : KnowledgeSyncProvider
    {
        private MetadataStore _store;
        private SyncId _replicaId;

        public abstract short ProviderVersion { get; }
        public abstract ItemMetadataSchema MetadataSchema { get; }
        public abstract void BeginSession();
        public abstract void EndSession();
        public abstract MetadataStore GetMetadataStore(out SyncId replicaId, out CultureInfo culture);
        public abstract object LoadChangeData(ItemFieldDictionary keyAndExpectedVersion, IEnumerable<SyncId> changeUnitsToLoad, RecoverableErrorReportingContext recoverableErrorReportingContext);
        public abstract void InsertItem(object itemData, IEnumerable<SyncId> changeUnitsToCreate, RecoverableErrorReportingContext recoverableErrorReportingContext, out ItemFieldDictionary keyAndUpdatedVersion, out bool commitKnowledgeAfterThisItem);
        public abstract void UpdateItem(object itemData, IEnumerable<SyncId> changeUnitsToUpdate, ItemFieldDictionary keyAndExpectedVersion, RecoverableErrorReportingContext recoverableErrorReportingContext, out ItemFieldDictionary keyAndUpdatedVersion, out bool commitKnowledgeAfterThisItem);
        public abstract void DeleteItem(ItemFieldDictionary keyAndExpectedVersion, RecoverableErrorReportingContext recoverableErrorReportingContext, out bool commitKnowledgeAfterThisItem);

        public sealed override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext)
        {
            BeginSession();
            CultureInfo culture;
            _store = GetMetadataStore(out _replicaId, out culture);
        }

        public sealed override void EndSession(SyncSessionContext syncSessionContext)
        {
            EndSession();
            _store = null;
        }

        public sealed override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            batchSize = 100;
            knowledge = new SyncKnowledge(IdFormats, _replicaId, 0);
        }

        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            changeDataRetriever = null;
            var batch = new ChangeBatch(IdFormats, destinationKnowledge, new ForgottenKnowledge());
            batch.SetLastBatch();
            return batch;
        }

        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            changeDataRetriever = null;
            var batch = new FullEnumerationChangeBatch(IdFormats, knowledgeForDataRetrieval, new ForgottenKnowledge());
            batch.SetLastBatch();
            return batch;
        }

        public sealed override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
        }

        public sealed override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics)
        {
        }
    }

    /// <summary>A simple provider whose changes are found by listing all its items every session.</summary>
    public abstract class FullEnumerationSimpleSyncProvider : SimpleSyncProvider
    {
        public abstract void EnumerateItems(FullEnumerationContext context);

        /// <summary>As the source, lists the items; the plain stand-in reports no changes from the listing.</summary>
        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            EnumerateItems(new FullEnumerationContext());
            return base.GetChangeBatch(batchSize, destinationKnowledge, out changeDataRetriever);
        }
    }
}
