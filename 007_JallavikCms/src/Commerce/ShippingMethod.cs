using System;
using System.Collections.Generic;

using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Commerce
{
    [Serializable()]
    public class ShippingMethod : CommerceBaseObject, IShippingMethod
    {
        #region Member
        protected ShippingMethodDal _shippingDalInstance = null;
        #endregion

        #region Constructors

        public ShippingMethod() : base() { }
        public ShippingMethod(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion

        #region Properties

        protected ShippingMethodDal ShippingMethodDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (_shippingDalInstance == null)
                {
                    _shippingDalInstance = new ShippingMethodDal(RequestInformation);
                }

                return _shippingDalInstance;
            }
            set
            {
                _shippingDalInstance = value;
            }
        }
        #endregion

        #region Public methods

        ///	<summary>
        ///	Adds a shipping method to the database
        ///	</summary>
        ///	<param name="shippingMethod"> the shipping method to add. You should populate the
        /// title, a flag that indicates if the shipping method is active,
        /// any provider specific shipping information (like the carrier service name, etc), and
        /// the password if the shipping method requires one.</param>
        ///	<returns>
        ///	ShippingMethod object containing the added shipping methods data. The Password
        ///   field will be empty if it exists - for security purposes.
        ///	</returns>
        public ShippingMethodData Add(ShippingMethodData shippingMethod)
        {
            try
            {
                CheckUserPermission(0);
                // Validation runs after the permission check and before the write, so invalid or
                // duplicate methods are never stored.
                Validate(shippingMethod);
                return ShippingMethodDal.Add(shippingMethod);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        ///	<summary>
        ///	Updates a shipping method in the database
        ///	</summary>
        ///	<param name="shippingMethod">Shipping method object to update. You should populate the
        /// title, a flag that indicates if the shipping method is active,
        /// any provider specific shipping information (like the carrier service name, etc), and
        /// the password if the shipping method requires one.</param>
        ///	<returns>
        ///	ShippingMethod object containing the update shipping method data.
        ///	</returns>
        public ShippingMethodData Update(ShippingMethodData shippingMethod)
        {
            try
            {
                CheckUserPermission(0);
                Validate(shippingMethod);
                ShippingMethodDal.Update(shippingMethod);
                return shippingMethod;
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        ///	<summary>
        ///	Deletes a single shipping method from the database
        ///	</summary>
        ///	<param name="id">Shipping method ID</param>
        public void Delete(long id)
        {
            try
            {
                CheckUserPermission(0);
                ShippingMethodDal.Delete(id);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        ///	<summary>
        ///	Gets a single shipping method from the database
        ///	</summary>
        ///	<param name="id">Shipping method ID</param>
        ///	<returns>
        ///	ShippingMethod object containing the method data.
        /// The Password field will be empty if it exists - for security reasons.
        ///	</returns>
        public ShippingMethodData GetItem(long id)
        {
            try
            {
                var criteria = new Criteria<ShippingMethodProperty>();
                // Filtering on id yields at most one method; null is returned when none matches.
                criteria.AddFilter(ShippingMethodProperty.id, CriteriaFilterOperator.EqualTo, id);
                var methodList = GetList(criteria);
                if (methodList.Count > 0)
                {
                    return methodList[0];
                }
                return null;
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        ///	<summary>
        ///	Gets list of shipping method from the database based on the given criteria.
        ///	</summary>
        ///	<param name="criteria">search criteria</param>
        ///	<returns>
        ///	list of ShippingMethod objects containing the  shipping method, data.
        /// The Password field will be empty if it exists - for security reasons.
        ///	</returns>
        public List<ShippingMethodData> GetList(Criteria<ShippingMethodProperty> criteria)
        {
            try
            {
                return ShippingMethodDal.GetList(criteria);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        private void Validate(ShippingMethodData shippingMethod)
        {
            // Name and ProviderService may not contain angle brackets; both must be non-null, or
            // IndexOfAny throws NullReferenceException.
            if (shippingMethod.Name.IndexOfAny(new char[] { '>', '<' }) > -1)
            {
                throw new SpecialCharactersException();
            }
            if (shippingMethod.ProviderService.IndexOfAny(new char[] { '>', '<' }) > -1)
            {
                throw new SpecialCharactersException();
            }
            // Uniqueness is decided by the data layer; the error message refers to the name and
            // service pair.
            if (!ShippingMethodDal.IsTitleUnique(shippingMethod))
            {
                throw new TitleAlreadyExistsException(new EkMessageHelper(this.RequestInformation).GetMessage("lbl err ship method name service exists"));
            }
        }

        #endregion
    }
}
