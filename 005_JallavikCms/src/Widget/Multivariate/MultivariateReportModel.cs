/*
 * Counts hits and conversions per variant guid, keeping them in the ASP.NET application cache and
 * writing to the SQL-backed model only at a threshold or when an entry leaves the cache. Reads go
 * to the store first, then swap in the cached record, because it may hold counts not yet written.
 * Writes go through SetCacheRecord, which registers RemovedCallback so that removing an entry
 * persists its counts. Without an HttpContext the cache helpers store nothing and hand back fresh
 * empty records.
 */
namespace Jallavik.Cms.Widget.Multivariate
{
    using System;
    using System.Configuration;
    using System.Collections.Generic;
    using System.Web;
    using System.Web.Caching;

    using Jallavik.Cms.Instrumentation;

    public class MultivariateReportModel : BaseDataModel, IMultivariateReportModel
    {
        #region Members

        private const string _table = "multivariate_report";

        /// <summary>
        /// Backing store that every read and write ultimately reaches; this class only layers
        /// cached counters over it.
        /// </summary>
        private IMultivariateReportModel _model;
        /// <summary>
        /// Combined hits plus conversions at which AddHits writes a record through to the store.
        /// </summary>
        private readonly int _threshold;
        #endregion

        #region Constructors

        public MultivariateReportModel()
        {
            int threshold = 100;
            // TryParse sets threshold to 0 when it fails, including when the key is missing, so
            // the else branch must assign 100 explicitly.
            if (Int32.TryParse(ConfigurationManager.AppSettings.Get("ek_MultivariateThreshold"), out threshold))
            {
                _threshold = threshold;
            }
            else
            {
                Log.WriteWarning("Multivariate threshold could not parse web.config key \"ek_MultivariateThreshold\". Setting value to 100");
                _threshold = 100;
            }
            _model = new SqlMultivariateReportModel();
        }

        #endregion

        #region Private Accessors

        private Cache Cache
        {
            get
            {
                // Outside a web request there is no cache, so HasCacheRecord is false and
                // SetCacheRecord does nothing.
                if (HttpContext.Current == null) return null;
                return HttpContext.Current.Cache;
            }
        }

        #endregion

        #region Cache Logic

        private string GetCacheRecordKey(Guid variantGuid)
        {
            return variantGuid.ToString();
        }

        private bool HasCacheRecord(Guid variantGuid)
        {
            // Only a MultivariateReportData under the guid counts; any other object stored under
            // that key is ignored.
            return Cache != null && Cache[GetCacheRecordKey(variantGuid)] is MultivariateReportData;
        }

        private MultivariateReportData GetCacheRecord(Guid variantGuid)
        {
            if (Cache != null)
            {
                // Creates and stores an empty record on a miss, so callers always receive a
                // non-null object; with no cache the returned record is detached and unsaved.
                if (!HasCacheRecord(variantGuid))
                {
                    Cache[GetCacheRecordKey(variantGuid)] = new MultivariateReportData();
                }
                return Cache[GetCacheRecordKey(variantGuid)] as MultivariateReportData;
            }
            return new MultivariateReportData();
        }

        private void SetCacheRecord(Guid variantGuid, MultivariateReportData record)
        {
            if (Cache != null)
            {
                // A null record means drop the entry; removing an entry that was inserted with
                // RemovedCallback runs the callback, which saves its counts.
                if (record == null)
                {
                    Cache.Remove(GetCacheRecordKey(variantGuid));
                    return;
                }
                if (!(Cache[GetCacheRecordKey(variantGuid)] is MultivariateReportData))
                {
                    Cache[GetCacheRecordKey(variantGuid)] = new MultivariateReportData();
                }
                // No expiration and NotRemovable keep the counts in memory until the entry is
                // explicitly removed or replaced, at which point RemovedCallback persists them.
                Cache.Insert(GetCacheRecordKey(variantGuid), record, null, Cache.NoAbsoluteExpiration, Cache.NoSlidingExpiration, CacheItemPriority.NotRemovable, RemovedCallback);
            }
        }

        public void RemovedCallback(String key, object value, CacheItemRemovedReason reason)
        {
            MultivariateReportData record = value as MultivariateReportData;
            if (record != null)
            {
                // Writes the in-memory totals back to the store under the record's own ID and
                // guid.
                _model.Update(record.ID, record.PageID, record.CombinationGuid, record.Hits, record.Conversions, record.Disabled);
            }
        }

        #endregion

        #region IMultivariateReportModel [Overrideable] Interface

        public MultivariateReportData Create(long pageId, Guid variantGuid, int hits, int conversions)
        {
            MultivariateReportData record = _model.Create(pageId, variantGuid, hits, conversions);
            SetCacheRecord(variantGuid, record);
            return record;
        }

        public MultivariateReportData Update(long id, long pageId, Guid variantGuid, int hits, int conversions, bool disabled)
        {
            // Removing first lets the callback flush the old cached counts before the caller's
            // values are written, so the later write wins.
            SetCacheRecord(variantGuid, null);
            MultivariateReportData record = _model.Update(id, pageId, variantGuid, hits, conversions, disabled);
            SetCacheRecord(variantGuid, record);
            return record;
        }

        public MultivariateReportData FindByID(long id)
        {
            MultivariateReportData record = _model.FindByID(id);
            // The cached copy is preferred because it may carry counts newer than the stored row.
            if (HasCacheRecord(record.CombinationGuid))
            {
                return GetCacheRecord(record.CombinationGuid);
            }
            return record;
        }

        public List<MultivariateReportData> FindByPageID(long pageId)
        {
            List<MultivariateReportData> records = _model.FindByPageID(pageId);
            for (int i = 0; i < records.Count; ++i)
            {
                if (HasCacheRecord(records[i].CombinationGuid))
                {
                    records[i] = GetCacheRecord(records[i].CombinationGuid);
                }
            }
            return records;
        }

        public MultivariateReportData FindByCombinationGuid(Guid combinationGuid)
        {
            MultivariateReportData record = _model.FindByCombinationGuid(combinationGuid);
            if (record != null && HasCacheRecord(record.CombinationGuid))
            {
                record = GetCacheRecord(record.CombinationGuid);
            }
            return record;
        }

        public List<MultivariateReportData> FindAll()
        {
            // Returns stored values only; cached counts not yet written are not merged in.
            return _model.FindAll();
        }

        public void IncrementHits(long pageId, Guid variantGuid)
        {
            AddHits(pageId, variantGuid, 1, 0);
        }

        public void IncrementConversions(long pageId, Guid variantGuid)
        {
            AddHits(pageId, variantGuid, 0, 1);
        }

        public void AddHits(long pageId, Guid variantGuid, int hits, int conversions)
        {
            MultivariateReportData record;
            // On the first touch of a variant the stored row is loaded, or a zero-count row is
            // created when none exists.
            if (!HasCacheRecord(variantGuid))
            {
                record = FindByCombinationGuid(variantGuid);
                if (record == null)
                {
                    record = Create(pageId, variantGuid, 0, 0);
                }
            }
            else
            {
                record = GetCacheRecord(variantGuid);
            }

            record.Hits += hits;
            record.Conversions += conversions;

            // With threshold 100 and a record at 60 hits and 39 conversions, IncrementHits makes
            // it 61 + 39 = 100, which reaches the threshold and writes through.
            if ((record.Hits + record.Conversions) >= _threshold) {
                _model.Update(record.ID, record.PageID, record.CombinationGuid, record.Hits, record.Conversions, record.Disabled);
                // Reloads so the cached object matches the stored row; counts are not reset, so
                // once the total reaches the threshold every later call writes through.
                record = _model.FindByCombinationGuid(variantGuid);
            }
            SetCacheRecord(variantGuid, record);
        }

        public void Remove(long id)
        {
            _model.Remove(id);
        }

        public void RemoveByPageID(long pageId)
        {
            // Cache entries are dropped before the rows are deleted, so each removal callback
            // saves its counts while the row still exists.
            _model.FindByPageID(pageId).ForEach
            (
                delegate(MultivariateReportData r)
                {
                    SetCacheRecord(r.CombinationGuid, null);
                }
            );
            _model.RemoveByPageID(pageId);
        }

        public bool IsMultivariateAdmin()
        {
            return _model.IsMultivariateAdmin();
        }

        #endregion
    }
}
