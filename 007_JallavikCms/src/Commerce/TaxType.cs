using System;
using System.Collections.Generic;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a means of managing <see cref="Jallavik.Cms.Commerce.TaxTypeData"/> objects and their collections.
    /// </summary>
    public class TaxType : CommerceBaseObject, ITaxType, ICmsObject
    {

        #region Constructors

        /// <summary>
        /// Creates an empty instance.
        /// </summary>
        public TaxType()
        {
        }

        /// <summary>
        /// Creates an instance with the specified information.
        /// </summary>
        /// <param name="requestInformation">The information used to communicate with the framework.</param>
        public TaxType(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Created on first use of the TaxTypeDal property and then reused for the life of this
        /// object.
        /// </summary>
        private TaxTypeDal _taxTypeDalInstance = null;
        internal TaxTypeDal TaxTypeDal
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (this._taxTypeDalInstance == null)
                {
                    this._taxTypeDalInstance = new TaxTypeDal(this.RequestInformation);
                }

                return this._taxTypeDalInstance;
            }
        }

        #endregion

        #region Public

        #region Add

        /// <summary>
        /// Adds a TaxType.
        /// </summary>
        /// <param name="taxTypeData">The TaxType to add.</param>
        /// <returns>The added TaxType.</returns>
        public TaxTypeData Add(TaxTypeData taxTypeData)
        {
            this.CheckUserPermission(0);
            taxTypeData.Id = this.TaxTypeDal.Save(taxTypeData);
            return taxTypeData;
        }

        #endregion

        #region Update

        /// <summary>
        /// Updates a TaxType.
        /// </summary>
        /// <param name="taxTypeData">The TaxType data to update.</param>
        /// <returns>The updated TaxType.</returns>
        public TaxTypeData Update(TaxTypeData taxTypeData)
        {
            this.CheckUserPermission(0);
            taxTypeData.Id = this.TaxTypeDal.Save(taxTypeData);
            return taxTypeData;
        }

        #endregion

        #region Delete

        /// <summary>
        /// Deletes the specified TaxType.
        /// </summary>
        /// <param name="id">The ID of the TaxType.</param>
        public void Delete(long id)
        {
            this.CheckUserPermission(0);
            // Rates that use this type are not checked here, unlike TaxClass.Delete.
            this.TaxTypeDal.Delete(id);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Gets a specific TaxType.
        /// </summary>
        /// <param name="id">The ID of the TaxType.</param>
        /// <returns>The TaxType.</returns>
        public TaxTypeData GetItem(long id)
        {
            Criteria<TaxTypeProperty> criteria = new Criteria<TaxTypeProperty>(TaxTypeProperty.TaxTypeId, EkEnumeration.OrderByDirection.Descending);
            criteria.Filters.Add(new CriteriaFilter<TaxTypeProperty>(TaxTypeProperty.TaxTypeId, CriteriaFilterOperator.EqualTo, id));

            List<TaxTypeData> taxTypeData = this.GetList(criteria);

            if (taxTypeData.Count > 0)
            {
                return taxTypeData[0];
            }
            else
            {
                // A missing type throws rather than returning null.
                throw new ApplicationException(string.Format(Errors.TaxType_NotFound, id));
            }
        }

        #endregion

        #region GetList

        /// <summary>
        /// Gets a list of TaxTypes.
        /// </summary>
        /// <param name="criteria">Filters and sorts the list.</param>
        /// <returns>The list of TaxTypes.</returns>
        public List<TaxTypeData> GetList(Criteria<TaxTypeProperty> criteria)
        {
            return this.TaxTypeDal.GetTaxTypeList(criteria);
        }

        #endregion

        #endregion

    }
}
