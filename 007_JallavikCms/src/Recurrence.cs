/*
 * Supports adding, updating, deleting and looking up recurrence records by passing each call to a
 * RecurrenceDal that is created on first use from the request information. Add and Update both
 * call the same Save, so the two methods behave identically here. GetItem builds an Id filter and
 * reuses GetList, so a single lookup goes through the same list query as a filtered search.
 */
namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Search;

    internal class Recurrence : CommerceBaseObject
    {
        #region private variables

        private RecurrenceDal _RecurrenceDalInstance;

        #endregion private variables

        #region public API

        #region constructors
        public Recurrence()
            : base() { }

        public Recurrence(EkRequestInformation requestInformation)
            : base(requestInformation) { }
        #endregion constructors

        #region private properties

        /// <summary>
        /// Throws InvalidOperationException when no request information is set. Otherwise it
        /// creates the DAL on first access and returns that same instance on later accesses.
        /// </summary>
        internal RecurrenceDal RecurrenceDal
        {
            get
            {
                if (this.RequestInformation == null)
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);

                return this._RecurrenceDalInstance ?? (this._RecurrenceDalInstance = new RecurrenceDal(this.RequestInformation));
            }
        }

        #endregion private properties

        #region public methods
        public void Add(RecurrenceData RecurrenceData)
        {
            this.RecurrenceDal.Save(RecurrenceData);
        }

        public void Update(RecurrenceData RecurrenceData)
        {
            this.RecurrenceDal.Save(RecurrenceData);
        }

        public void Delete(long id)
        {
            this.RecurrenceDal.Delete(id);
        }

        public RecurrenceData GetItem(long id)
        {
            Criteria<RecurrenceProperty> criteria = new Criteria<RecurrenceProperty>(RecurrenceProperty.Id, EkEnumeration.OrderByDirection.Ascending);
            criteria.Filters.Add(new CriteriaFilter<RecurrenceProperty>(RecurrenceProperty.Id, CriteriaFilterOperator.EqualTo, id));

            var recurrences = GetList(criteria);

            // An id with no matching row returns null rather than throwing.
            if (recurrences.Count == 0)
            {
                return null;
            }

            // If more than one row matched, only the first one in ascending Id order is returned.
            return recurrences[0];
        }

        public List<RecurrenceData> GetList(Criteria<RecurrenceProperty> criteria)
        {
            return this.RecurrenceDal.GetRecurrenceList(criteria);
        }

        #endregion public methods

        #endregion public API
    }
}
