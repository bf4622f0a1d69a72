using System;
using System.Collections.Generic;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;


namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a means of managing <see cref="Jallavik.Cms.Commerce.TaxClassData"/> objects and their collections.
    /// </summary>
    public class TaxClass : CommerceBaseObject, ITaxClass, ICmsObject
    {

        #region Constructors

        /// <summary>
        /// Creates an empty instance.
        /// </summary>
        public TaxClass()
        {
        }

        /// <summary>
        /// Creates an instance with the specified information.
        /// </summary>
        /// <param name="requestInformation">The information used to communicate with the framework.</param>
        public TaxClass(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Created on first use of the TaxClassDal property and then reused for the life of this
        /// object.
        /// </summary>
        private TaxClassDal _taxClassDalInstance = null;
        internal TaxClassDal TaxClassDal
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (this._taxClassDalInstance == null)
                {
                    this._taxClassDalInstance = new TaxClassDal(this.RequestInformation);
                }

                return this._taxClassDalInstance;
            }
        }

        #endregion

        #region Public

        /// <summary>
        /// Sets the TaxClass Ids explicitly.
        /// </summary>
        /// <param name="taxClassList">The TaxClasses to add.</param>
        public void AddList(List<TaxClassData> taxClassList)
        {
            // The same permission check is made here as in Add, Update and Delete. The IDs are given
            // by the DAL, starting at 0, and any IDs in the list are overwritten.
            this.CheckUserPermission(0);
            this.TaxClassDal.AddList(taxClassList);
        }

        #region Add

        /// <summary>
        /// Adds a TaxClass.
        /// </summary>
        /// <param name="taxClassData">The TaxClass to add.</param>
        /// <returns>The added TaxClass.</returns>
        public TaxClassData Add(TaxClassData taxClassData)
        {
            this.CheckUserPermission(0);
            taxClassData.Id = this.TaxClassDal.Save(taxClassData);
            return taxClassData;
        }

        #endregion

        #region Update

        /// <summary>
        /// Updates a TaxClass.
        /// </summary>
        /// <param name="taxClassData">The TaxClass data to update.</param>
        /// <returns>The updated TaxClass.</returns>
        public TaxClassData Update(TaxClassData taxClassData)
        {
            this.CheckUserPermission(0);
            // Update and Add both go through the same Save, and the stored procedure decides
            // between insert and update using the ID.
            taxClassData.Id = this.TaxClassDal.Save(taxClassData);
            return taxClassData;
        }

        #endregion

        #region Delete

        /// <summary>
        /// Deletes the specified TaxClass.
        /// </summary>
        /// <param name="id">The ID of the TaxClass.</param>
        public void Delete(long id)
        {
            this.CheckUserPermission(0);
            // A class still used by tax rates is left in place without any error, so the caller
            // cannot tell from this method whether it was deleted.
            if (!this.IsUsed(id))
            {
                this.TaxClassDal.Delete(id);
            }
        }

        #endregion

        #region IsUsed

        /// <summary>
        /// Checks to see if the specified TaxClass has associated TaxRates.
        /// </summary>
        /// <param name="id">ID of the TaxClass.</param>
        /// <returns>True if this TaxClass is used by any TaxRates.</returns>
        public bool IsUsed(long id)
        {
            return this.TaxClassDal.IsUsed(id);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Gets a specific TaxClasses.
        /// </summary>
        /// <param name="id">The ID of the TaxClass.</param>
        /// <returns>The taxClass.</returns>
        public TaxClassData GetItem(long id)
        {
            // The sort is only needed to build the criteria, since the ID filter returns at most
            // the one matching class.
            Criteria<TaxClassProperty> criteria = new Criteria<TaxClassProperty>(TaxClassProperty.TaxClassId, EkEnumeration.OrderByDirection.Descending);
            criteria.Filters.Add(new CriteriaFilter<TaxClassProperty>(TaxClassProperty.TaxClassId, CriteriaFilterOperator.EqualTo, id));

            List<TaxClassData> taxClasses = this.GetList(criteria);

            if (taxClasses.Count > 0)
            {
                return taxClasses[0];
            }
            else
            {
                // A missing class throws here, whereas Tax.GetItem returns null for a missing
                // rate.
                throw new ApplicationException(string.Format(Errors.TaxClass_NotFound, id));
            }
        }

        #endregion

        #region GetList

        /// <summary>
        /// Gets a list of TaxClasses.
        /// </summary>
        /// <param name="criteria">Filters and sorts the list.</param>
        /// <returns>The list of TaxClasses.</returns>
        public List<TaxClassData> GetList(Criteria<TaxClassProperty> criteria)
        {
            return this.TaxClassDal.GetTaxClassList(criteria);
        }

        #endregion

        #endregion

    }
}
