using System;
using System.Collections.Generic;
using System.Collections;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Controls.Commerce.CartControl;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Model defining cart control interactions
    /// </summary>
    internal class CartModel : ICartModel
    {
        #region Constructors

        /// <summary>
        /// default constructor 
        /// </summary>
        public CartModel()
            : this(null)
        { }

        /// <summary>
        /// initializes the class by loading the default cart
        /// </summary>
        /// <param name="iPublishEvent">IPublishEvent</param>
        public CartModel(IPublishEvent iPublishEvent)
            : this(iPublishEvent, null)
        { }

        /// <summary>
        /// Constructor for CartModel
        /// </summary>
        /// <param name="iPublishEvent">IPublishEvent</param>
        /// <param name="basketApi">BasketApi</param>
        public CartModel(IPublishEvent iPublishEvent, BasketApi basketApi)
        {
            // Both may be null; the basket API is then created on first use by the BasketApi
            // property.
            _iPublishEvent = iPublishEvent;
            _basketApi = basketApi;
            // The default cart must be loaded before the query string is applied, because adding
            // products writes into _cart.
            LoadDefault();
            UpdateFromQueryString();
        }

        #endregion

        #region ICartModel Members

        #region Properties

        private BasketApi BasketApi
        {
            get {
                // Created lazily, so every member goes through this property rather than the
                // field.
                return _basketApi ?? (_basketApi = new BasketApi());
            }
        }
        /// <summary>
        /// Apply a coupon code to the current cart
        /// </summary>
        /// <returns>true or false</returns>
        public bool ApplyCoupon(string couponCode)
        {
            // Coupons are applied only to a cart that already has a positive id.
            if (this.Id <= 0)
            {
                return false;
            }
            if (string.IsNullOrEmpty(couponCode))
            {
                return false;
            }
            Jallavik.Cms.Commerce.ICoupon coupon = null;
            try
            {
                coupon = ObjectFactory.GetCoupon();
                long couponId = coupon.GetCouponId(couponCode);
                // An unknown code gives an id of zero or less and is reported to the shopper as
                // not recognized.
                if (couponId > 0 && coupon.ValidateCoupon(couponId))
                {
                    coupon.ApplyCouponToBasket(couponId, this.Id);
                    return true;
                }
                else
                {
                    this.PublishEvent("lbl The coupon code was not recognized", true, "Warning coupon not recognized in cart server control", System.Diagnostics.EventLogEntryType.Warning);
                    return false;
                }
            }
            catch (Common.CmsException ee)
            {
                this.PublishEvent(ee.Message, false, ee, System.Diagnostics.EventLogEntryType.Warning);
                return false;
            }
            catch (Exception ee)
            {
                this.PublishEvent("lbl Error processing coupon", true, ee, System.Diagnostics.EventLogEntryType.Error);
                return false;
            }
            finally
            {
                coupon = null;
            }
        }

        /// <summary>
        /// Property Coupons
        /// </summary>
        /// <returns>List of Coupons</returns>
        public List<ICartCoupon> Coupons
        {
            get
            {
                List<ICartCoupon> returnValue = new List<ICartCoupon>();
                if (this.Id <= 0)
                {
                    return returnValue;
                }

                // Records codes already listed as applied so the second pass lists each unapplied
                // coupon only once.
                Hashtable seenCoupons = new Hashtable();
                // The calculation is cached in bcd and reused; GetCartSubtotal also overwrites
                // this cache.
                if (bcd == null)
                {
                    bcd = cApi.CalculateBasketCoupons(this._cart);
                }
                if (bcd != null && bcd.BasketCoupons != null)
                {
                    // Codes are used as Hashtable keys, so a code appearing twice among the
                    // applied coupons throws on Add.
                    foreach (AppliedCouponData appliedCoupon in bcd.BasketCoupons)
                    {
                        CartCoupon newCartCoupon = new CartCoupon();
                        newCartCoupon.Code = appliedCoupon.Coupon.Code;
                        newCartCoupon.Discount = this.FormatCurrency(appliedCoupon.CouponDiscount);
                        newCartCoupon.Applied = true;
                        returnValue.Add(newCartCoupon);
                        seenCoupons.Add(newCartCoupon.Code, true);
                    }
                }

                //look in cart for coupons that might not have been applied
                this.allCartCoupons = bcd.AllBasketCoupons;
                // When the calculation reports no coupons at all, the coupon list stored for the
                // basket is read directly.
                if (this.allCartCoupons.Count == 0)
                {
                    this.allCartCoupons = cApi.GetCouponsAppliedToBasket(bcd.Basket.Id);
                }
                foreach (CouponData couponInCart in this.allCartCoupons)
                {
                    if (!seenCoupons.ContainsKey(couponInCart.Code))
                    {
                        CartCoupon newCartCoupon = new CartCoupon();
                        newCartCoupon.Code = couponInCart.Code;
                        // Coupons present in the cart but not applied show a zero discount.
                        newCartCoupon.Discount = this.FormatCurrency(0.0M);
                        newCartCoupon.Applied = false;
                        returnValue.Add(newCartCoupon);
                    }
                }
                return returnValue;
            }
        }

        /// <summary>
        /// Create a new basket and save current cart off
        /// </summary>
        /// <param name="name">new name to give to cart that has "stuff" in it</param>
        /// <returns>Did we create a new cart</returns>
        public bool Create(string name)
        {
            if (this.Id <= 0)
            {
                return false;
            }
            if (string.IsNullOrEmpty(name))
            {
                return false;
            }

            // The currently loaded cart is left saved as it is; a new, named basket becomes the
            // user's default.
            this._cart = new CmsBasket(this.BasketApi.RequestInformationRef);
            this._cart.Name = name;
            this._cart.UserId = this.BasketApi.UserId;
            this._cart.SaveBasket();
            // SetDefault reads Id from the new _cart, so it must come after SaveBasket has given
            // it an id.
            this.SetDefault();
            return this.LoadDefault();
        }

        /// <summary>
        /// Delete a saved cart for current user
        /// </summary>
        /// <param name="savedId">id of cart to delete</param>
        public void DeleteSaved(long savedId)
        {
            if (savedId <= 0)
            {
                return;
            }
            this.BasketApi.Delete(savedId);
        }

        /// <summary>
        /// Gets the cart Id
        /// </summary>
        /// <returns>cart id</returns>
        public long Id
        {
            get
            {
                // Any missing cart or non-positive basket id is reported as 0, which the other
                // members treat as no cart.
                return (this._cart == null || this._cart.Id <= 0) ? 0 : this._cart.Id;
            }
        }

        /// <summary>
        /// Is cart empty
        /// </summary>
        /// <returns>true or false</returns>
        public bool IsEmpty
        {
            get
            {
                return (this.Id == 0 || this._cart == null || this._cart.Items == null || this._cart.Items.Count == 0);
            }
        }

        /// <summary>
        /// is there a subscription in the cart
        /// </summary>
        /// <returns>true or false</returns>
        public bool CartHasSubscriptionProducts()
        {
            if (this.Id <= 0 || this.IsEmpty)
            {
                return false;
            }
            foreach (BasketItem item in this._cart.Items)
            {
                // Returns on the first subscription product found.
                if (Common.EkEnumeration.CatalogEntryType.Subscription == item.ProductType)
                {
                    return true;
                }
            }
            return false;
        }


        /// <summary>
        /// Property CartClosedForAdding - placeholder
        /// </summary>
        /// <returns>true or false</returns>
        /// <remarks>important! Never check for this.Id > 0</remarks>
        public bool CartClosedForAdding
        {
            get
            {
                // Always false, so the closed-cart branch in UpdateFromQueryString is never taken.
                return false;
            }
        }

        /// <summary>
        /// Can this item be added to this cart?
        /// </summary>
        /// <param name="itemId">the id of the item in question</param>
        /// <returns>true or false</returns>
        /// <remarks>important! never check for this.Id >0</remarks>
        public bool AllowAddItemToCart(long itemId)
        {
            // Does not require a positive Id, so adding to a cart not yet saved is allowed.
            if (this.IsEmpty)
            {
                return true;
            }
            bool allow = true;
            foreach (BasketItem item in this._cart.Items)
            {
                // A subscription product already in the cart cannot be added again; any other
                // product can.
                if (item.ProductId == itemId && Common.EkEnumeration.CatalogEntryType.Subscription == item.ProductType)
                {
                    return false;
                }
            }
            return allow;
        }

        /// <summary>
        /// Property Items returns a list of Items
        /// </summary>
        /// <returns>List of Items</returns>
        public List<ICartItem> Items
        {
            get
            {
                List<ICartItem> returnValue = new List<ICartItem>();
                if (this.IsEmpty)
                {
                    return returnValue;
                }
                foreach (BasketItem cartItem in this._cart.Items)
                {
                    ICartItem newCartItem = new CartItem();
                    newCartItem.Count = cartItem.Quantity;
                    newCartItem.Id = cartItem.Id;
                    newCartItem.Name = cartItem.ProductTitle;
                    // Only variants have an extended name, taken from the variant title.
                    newCartItem.NameExtended = (Common.EkEnumeration.CatalogEntryType.Variant == cartItem.ProductType) ? cartItem.Variant.Title : "";
                    newCartItem.ProductId = cartItem.ProductId;
                    newCartItem.ProductLanguage = cartItem.ProductLanguage;
                    newCartItem.Quicklink = cartItem.Quicklink;
                    // Variants take their SKU and prices from the variant; other types from the
                    // item itself.
                    if (cartItem.ProductType == Common.EkEnumeration.CatalogEntryType.Variant)
                    {
                        newCartItem.Sku = cartItem.Variant.Sku;
                        newCartItem.ListPrice = this.FormatCurrency(cartItem.Variant.ListPrice);
                        newCartItem.SalePrice = this.FormatCurrency(cartItem.Variant.SalePrice);
                    }
                    else
                    {
                        newCartItem.Sku = cartItem.ProductSku;
                        newCartItem.ListPrice = this.FormatCurrency(cartItem.ListPrice);
                        newCartItem.SalePrice = this.FormatCurrency(cartItem.SalePrice);
                    }
                    newCartItem.Total = this.FormatCurrency(cartItem.AdjustedTotal);
                    newCartItem.ProductType = cartItem.ProductType;
                    newCartItem.Image = cartItem.Image;
                    newCartItem.ImageThumbnail = cartItem.ImageThumbnail;
                    newCartItem.Media = cartItem.Media;
                    if (cartItem.ProductType == Common.EkEnumeration.CatalogEntryType.Kit && cartItem.Configuration != null)
                    {
                        foreach (OptionGroupData group in cartItem.Configuration.Groups)
                        {
                            KitItem item = new KitItem();
                            item.Name = group.Name;
                            // Only the first option of each kit group is shown.
                            item.OptionName = group.Options[0].Name;
                            newCartItem.KitItems.Add(item);
                        }
                    }

                    returnValue.Add(newCartItem);
                }
                return returnValue;
            }
        }


        /// <summary>
        /// Load cart by id for current user
        /// </summary>
        /// <param name="id">cart id</param>
        /// <returns>did we load cart</returns>
        public bool Load(long id)
        {
            if (id <= 0) return false;
            // Anonymous visitors cannot switch carts, since the default basket is set per user id.
            if(BasketApi.UserId <= 0) return false;

            BasketApi.SetDefaultBasket(id, BasketApi.UserId);
            return this.LoadDefault();
        }

        /// <summary>
        /// Load cart for current user or visitor
        /// </summary>
        /// <returns>bool on whether a cart was loaded or not</returns>
        public bool LoadDefault()
        {
            // Without an HTTP context nothing is loaded and _cart keeps its previous value.
            if (!this.RunTime)
            {
                return false;
            }
            
            // Logged-in users get their default basket by user id; visitors by the visitor id from
            // the request.
            if (this.UserId > 0)
            {
                this._cart = this.BasketApi.GetDefaultBasket(this.UserId);
            }
            else
            {
                this._cart = this.BasketApi.GetDefaultBasket(this.ShopperGuid);
            }
            return true;
        }

        /// <summary>
        /// Get cart name
        /// </summary>
        /// <returns></returns>
        public string Name
        {
            get
            {
                return (this.Id <= 0) ? string.Empty : this._cart.Name;
            }
            set
            {
                if (this.Id <= 0)
                {
                    return;
                }
                this._cart.Name = value;
                // Renaming saves immediately; without a loaded cart the value is dropped.
                this._cart.SaveBasket();
            }
        }

        /// <summary>
        /// Remove All
        /// </summary>
        /// <returns></returns>
        public bool RemoveAllItems()
        {
            if (this.Id <= 0)
            {
                return false;
            }
            this.BasketApi.Empty(this.Id);
            return true;
        }

        /// <summary>
        /// Remove Item from cart with given itemId
        /// </summary>
        /// <param name="itemId">id of item to remove</param>
        /// <returns>did we remove item</returns>
        public bool RemoveItem(long itemId)
        {
            if (this.Id <= 0)
            {
                return false;
            }
            this._cart.RemoveItem(itemId);
            return true;
        }

        /// <summary>
        /// Remove coupon from current cart
        /// </summary>
        /// <param name="couponCode">couponCode to remove</param>
        /// <returns>true or false</returns>
        public bool RemoveCoupon(string couponCode)
        {
            if (this.Id <= 0)
            {
                return false;
            }
            if (string.IsNullOrEmpty(couponCode))
            {
                return false;
            }
            Coupon myApi = new Coupon(this.BasketApi.RequestInformationRef);
            long couponId = myApi.GetCouponId(couponCode);
            if (couponId <= 0)
            {
                return false;
            }
            myApi.RemoveCouponFromBasket(couponId, this.Id);
            return true;
        }

        /// <summary>
        /// Rename currently loaded cart
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public bool Rename(string name)
        {
            if (this.Id <= 0)
            {
                return false;
            }
            if (string.IsNullOrEmpty(name))
            {
                return false;
            }
            this._cart.Name = name;
            this._cart.SaveBasket();
            return true;
        }

        /// <summary>
        /// Get a list of saved carts for current user
        /// </summary>
        /// <returns>list of SavedCart</returns>
        public List<ISavedCart> SavedCarts
        {
            get
            {
                List<ISavedCart> returnValue = new List<ISavedCart>();
                // Anonymous visitors have no saved carts.
                if (this.UserId == 0)
                {
                    return returnValue;
                }

                foreach (Jallavik.Cms.Commerce.Basket cart in this.BasketApi.GetList(this.UserId))
                {
                    SavedCart newSavedCart = new SavedCart();
                    newSavedCart.Count = cart.Items.Count;
                    newSavedCart.Id = cart.Id;
                    newSavedCart.LastUpdated = cart.DateModified.ToString();
                    newSavedCart.Name = cart.Name;
                    // Each call recalculates coupons for that cart.
                    newSavedCart.Subtotal = this.GetCartSubtotal(cart);
                    returnValue.Add(newSavedCart);
                }
                return returnValue;
            }
        }

        /// <summary>
        /// Get the calculated cart subtotal
        /// </summary>
        /// <returns>Cart subtotal</returns>
        public string Subtotal
        {
            get
            {
                return this.GetCartSubtotal(this._cart);
            }
        }

        /// <summary>
        /// Get the calculated cart subtotal
        /// </summary>
        /// <returns>Cart subtotal</returns>
        public string GetCartSubtotal(Jallavik.Cms.Commerce.Basket cart)
        {
            string returnValue = string.Empty;

            // No cart or an unsaved cart gives an empty string rather than a formatted zero.
            if (cart == null || cart.Id <= 0)
            {
                return returnValue;
            }

            //It is loaded!

            CouponApi myApi = new CouponApi();
            // For the loaded cart this also overwrites the bcd cache read by Coupons.
            BasketCalculatorData cartBcd = myApi.CalculateBasketCoupons(cart);
            if (cart == this._cart)
            {
                bcd = cartBcd;
            }

            // BasketTotal is used so coupon discounts are reflected in the subtotal.
            returnValue = this.FormatCurrency(cartBcd.BasketTotal);

            return returnValue;
        }

        /// <summary>
        /// //updated an item in the cart with new quantity
        /// </summary>
        /// <param name="itemId">itemId to update</param>
        /// <param name="quantity">the new quantity</param>
        public void Update(long itemId, int quantity)
        {
            if (this.Id <= 0)
            {
                return;
            }
            // Does nothing when no cart is loaded.
            this._cart.UpdateItemQuantity(itemId, quantity);
        }

        #endregion

        #endregion

        #region Content helpers

        /// <summary>
        /// Sets the current emp_cart_default_basket in UserBaskets
        /// </summary>
        protected void SetDefault()
        {
            if (this.Id <= 0)
            {
                return;
            }
            // Makes the loaded cart the user's default, so a later LoadDefault returns it.
            this.BasketApi.SetDefaultBasket(this.Id, this.UserId);
        }

        /// <summary>
        /// cart anon unique id for database
        /// </summary>
        /// <returns>string anon id</returns>
        protected string ShopperGuid
        {
            get
            {
                // Outside a request there is no visitor id, so an empty string is returned.
                return (this.RunTime)
                    ? CommonApi.GetVisitorID(System.Web.HttpContext.Current.Request, System.Web.HttpContext.Current.Response)
                    : string.Empty;
            }
        }


        /// <summary>
        /// Userid
        /// </summary>
        /// <returns>User id</returns>
        public long UserId
        {
            get
            {
                return this.BasketApi.UserId;
            }
        }

        /// <summary>
        /// Get the cart, directly from the datalayer, with no developer options
        /// </summary>
        /// <returns>Basket</returns>
        /// <remarks>Don't use this method in the core control code, use it to return the cart to the developer</remarks>
        public Jallavik.Cms.Commerce.Basket GetItem()
        {
            if (this.Id <= 0)
            {
                return null;
            }
            return this.BasketApi.GetItem(this.Id);
        }


        /// <summary>
        /// update item
        /// </summary>
        /// <param name="qty">quantity to update</param>
        public void UpdateItemQuantity(int qty)
        {
            if (this.Id > 0)
            {
                this._cart.UpdateItemQuantity(this.Id, qty);
            }
        }

        /// <summary>
        /// Remove everything
        /// </summary>
        public void RemoveAll()
        {
            if (this.Id > 0)
            {
                this.BasketApi.Empty(this.Id);
            }
        }

        /// <summary>
        /// save the cart
        /// </summary>
        public void Save()
        {
            if (this.Id > 0)
            {
                this._cart.SaveBasket();
            }
        }

        /// <summary>
        /// delete the cart
        /// </summary>
        public void Delete()
        {
            if (this.Id > 0)
            {
                this.BasketApi.Delete(this.Id);
            }
            // The cart reference is cleared even when no cart was saved.
            this._cart = null;
        }

        /// <summary>
        /// load cart by id
        /// </summary>
        /// <param name="id">cart id</param>
        public void LoadCart(long id)
        {
            // Cleared first, so a non-positive id leaves no cart loaded.
            this._cart = null;
            if (id <= 0)
            {
                return;
            }
            this._cart = this.BasketApi.GetItem(id);
        }

        /// <summary>
        /// create a new cart
        /// </summary>
        public void LoadNewCart()
        {
            this._cart = new CmsBasket(this.BasketApi.RequestInformationRef);
            // Saved at once so the new cart gets an id and the members guarded by Id work on it.
            this._cart.SaveBasket();
        }

        /// <summary>
        /// is this aspx / html?
        /// </summary>
        /// <returns>true or false</returns>
        public bool DesignTime
        {
            get
            {
                // Treated as design time whenever there is no current HTTP context.
                return (System.Web.HttpContext.Current == null);
            }
        }

        /// <summary>
        /// is this aspx / html?
        /// </summary>
        /// <returns>true or false</returns>
        public bool RunTime
        {
            get
            {
                return (!this.DesignTime);
            }
        }

        /// <summary>
        /// is this an empty cart?
        /// </summary>
        /// <returns>true or false</returns>
        public bool EmptyCart
        {
            get
            {
                // Requires _cart.Items to be non-null once Id is positive.
                return (this.Id <= 0 || !(0 < this._cart.Items.Count));
            }
        }

        /// <summary>
        /// saved carts count
        /// </summary>
        /// <returns>saved cart count</returns>
        public int SavedCartCount
        {
            get
            {
                // Each use of SavedCarts queries the basket list again and recalculates every
                // subtotal.
                if (this.SavedCarts == null ||  this.SavedCarts.Count <= 0)
                {
                    return 0;
                }
                return this.SavedCarts.Count;
            }
        }

        /// <summary>
        /// update or save things in the querystring
        /// </summary>
        public void UpdateFromQueryString()
        {
            if (this.RunTime)
            {

                string strConfig = "0";
                long itemId;
                long productId;
                int quantity = 1;

                //-----------------------------------------
                //  ADDING PRODUCTS AND VARIANTS via query string
                //-----------------------------------------
                if (System.Web.HttpContext.Current.Request.QueryString["product"] != null
                    && System.Web.HttpContext.Current.Request.QueryString["product"].Trim() != ""
                    && long.TryParse(System.Web.HttpContext.Current.Request.QueryString["product"].Trim(), out productId))
                {
                    if (this.BasketApi.CmsPreview)
                    {
                        this.PublishEvent("lbl cannot add preview product", true, "Attempt to add item to cart while in preview mode", System.Diagnostics.EventLogEntryType.Warning);
                        return;
                    }
                    if (this.CartClosedForAdding)
                    {
                        this.PublishEvent("lbl cannot add to closed cart", true, "Attempt to add item to cart that was closed for adding", System.Diagnostics.EventLogEntryType.Warning);
                        return;
                    }
                    // _gotProducts keeps the query string from adding the product twice in the
                    // life of this model.
                    if (this._gotProducts == false)
                    {
                        if (System.Web.HttpContext.Current.Request.QueryString["quantity"] != null
                            && System.Web.HttpContext.Current.Request.QueryString["quantity"].Trim() != ""
                            && int.TryParse(System.Web.HttpContext.Current.Request.QueryString["quantity"].Trim(), out quantity))
                        {
                            // Out-of-range quantities fall back to 1; a missing or unparsable
                            // quantity also leaves 1.
                            if (quantity < 0 || quantity > 10000)
                            {
                                quantity = 1;
                            }
                        }
                        this._gotProducts = true;

                        // config takes precedence over variant, and variant over a plain product.
                        if (System.Web.HttpContext.Current.Request.QueryString["config"] != null && System.Web.HttpContext.Current.Request.QueryString["config"].Trim() != "")
                        {
                            strConfig = System.Web.HttpContext.Current.Request.QueryString["config"];
                            //kit
                            this._cart.AddProduct(productId, this.ConvertToKitConfig(0, strConfig), quantity);
                        }
                        else if (System.Web.HttpContext.Current.Request.QueryString["variant"] != null
                            && System.Web.HttpContext.Current.Request.QueryString["variant"].Trim() != ""
                            && long.TryParse(System.Web.HttpContext.Current.Request.QueryString["variant"].Trim(), out itemId))
                        {
                            this._cart.AddProductVariant(productId, itemId, quantity);
                        }
                        else
                        {
                            this._cart.AddProduct(productId, quantity);
                        }
                        // Redirects to the URL without its query string so a reload does not add
                        // the product again.
                        this.ClearQueryString();
                    }
                }
            }
        }

        public string GetBasePath()
        {
            string res = System.Web.HttpContext.Current.Request.Url.ToString();
            int idx = res.IndexOf("?");
            // Everything from the first "?" on is dropped; a URL with no "?" is returned
            // unchanged.
            if(idx > 0)
            {
                res = res.Substring(0, idx);
            }
            return res;
        }

        /// <summary>
        /// clear querystring and redirect
        /// </summary>
        public void ClearQueryString()
        {
            // Requires _iPublishEvent to be set. The redirect passes false so the response is not
            // ended here.
            if (this._iPublishEvent.PublishEventFlag == false)
            {
                System.Web.HttpContext.Current.Response.Redirect(this.GetBasePath(), false);
            }
        }

        #endregion

        #region override

        /// <summary>
        /// Convert a list of OptionGroups to a KitConfigData
        /// </summary>
        /// <param name="itemId">item id</param>
        /// <param name="list">comma delimited listing</param>
        /// <returns>KitConfigData type</returns>
        protected Jallavik.Cms.Commerce.KitConfigData ConvertToKitConfig(long itemId, string list)
        {
            KitConfigData returnValue = new KitConfigData();
            List<OptionGroupData> Groups = new List<OptionGroupData>();
            // The list holds "group-option" pairs separated by commas, e.g. "12-34,15-40" gives
            // group 12 with option 34 and group 15 with option 40.
            string[] groupOptions = list.Split(new char[] { ',' });

            for (int i = 0; i < groupOptions.Length; i++)
            {
                OptionGroupData group = new OptionGroupData();
                string[] pairs = groupOptions[i].Split(new char[] { '-' });
                group.Id = Common.EkFunctions.ReadDbLong(pairs[0], 0);

                // Groups whose id is 0 or does not read as a number are skipped.
                if (group.Id > 0)
                {
                    group.Options.Add(new OptionGroupItemData(Common.EkFunctions.ReadDbLong(pairs[1], 0), Common.EkFunctions.ReadDbLong(pairs[0], 0), "", 0.0M));
                    Groups.Add(group);
                }
            }

            returnValue.BasketItemId = itemId;
            returnValue.Groups = Groups;

            return returnValue;
        }

        /// <summary>
        /// format the currency
        /// </summary>
        /// <param name="value">value</param>
        /// <returns>formated currency</returns>
        public string FormatCurrency(decimal value)
        {
            return Jallavik.Cms.Common.EkFunctions.FormatCurrency(value, this.CurrencyCulture);
        }

        /// <summary>
        ///  currency culture
        /// </summary>
        /// <returns>culture, ie. en-us</returns>
        protected string CurrencyCulture
        {
            get
            {
                // Design time falls back to en-us because request settings are unavailable without
                // a context.
                return (this.DesignTime)
                    ? "en-us"
                    : this.BasketApi.RequestInformationRef.CommerceSettings.CurrencyCultureCode;
            }
        }

        /// <summary>
        /// Get the cart, directly from the datalayer, with no developer options
        /// </summary>
        /// <returns>Basket</returns>
        /// <remarks>Don't use this method in the core control code, use it to return the cart to the developer</remarks>
        public Jallavik.Cms.Commerce.Basket Cart
        {
            get
            {
                return this._cart;
            }
        }


        /// <summary>
        /// Basket Api RequestInformation object
        /// </summary>
        /// <returns></returns>
        public Jallavik.Cms.Common.EkRequestInformation RequestInformationRef
        {
            get
            {
                return this.BasketApi.RequestInformationRef;
            }
        }

        /// <summary>
        /// publish a user error event
        /// </summary>
        /// <param name="friendlyMessage">The friendly message</param>
        /// <param name="translateFlag">force resource lookup</param>
        /// <param name="eventDetails">the descriptive event details</param>
        /// <param name="eventType">EventLogEntryType type</param>
        public void PublishEvent(string friendlyMessage, bool translateFlag, string eventDetails, System.Diagnostics.EventLogEntryType eventType)
        {
            // Events are dropped silently when no publisher was supplied.
            if (this._iPublishEvent != null)
            {
                this._iPublishEvent.PublishEvent(friendlyMessage, translateFlag, eventDetails, eventType);
            }
        }
        public void PublishEvent(string friendlyMessage, bool translateFlag, Exception ex, System.Diagnostics.EventLogEntryType eventType)
        {
            if (this._iPublishEvent != null)
            {
                this._iPublishEvent.PublishEvent(friendlyMessage, translateFlag, ex, eventType);
            }
        }

        /// <summary>
        /// PublishEvent
        /// </summary>
        /// <returns></returns>
        public IPublishEvent GetIPublishEvent
        {
            get
            {
                return this._iPublishEvent;
            }
        }
        #endregion

        #region Field declarations

        private Jallavik.Cms.Commerce.Basket _cart = null;
        private bool _gotProducts = false;
        private IPublishEvent _iPublishEvent = null;
        private BasketApi _basketApi = null;
        List<CouponData> allCartCoupons;
        private BasketCalculatorData bcd;
        private CouponApi cApi = new CouponApi();

        #endregion

        #region ValidateCart
        /// <summary>
        /// validate cart inventorty
        /// </summary>
        /// <returns>true if valid, false if not</returns>
        public bool ValidateCart()
        {
            bool valid = false;
            Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults results = null;
            try
            {
                OrderApi orderApi = new OrderApi();
                results = orderApi.ValidateOrderInventory(_cart);

                // Inventory problems are published as a warning, with the joined messages as both
                // the shopper text and the details.
                if (!results.IsValid)
                {
                    this.PublishEvent(Common.EkFunctions.GetAllValidationMessages(results), false, Common.EkFunctions.GetAllValidationMessages(results), System.Diagnostics.EventLogEntryType.Warning);
                }
                else
                {
                    valid = true;
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                results = null;
            }
            return valid;
        }
        #endregion

    }
}
