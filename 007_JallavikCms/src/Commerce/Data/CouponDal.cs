/*
 * Reads and writes coupons, their links to products, catalogs and taxonomies, and their use in
 * baskets and orders, mostly through one private pair of Execute helpers. Each public method fills
 * the command's parameters in a lambda and, where it reads, passes a second lambda that runs the
 * command and gives back a value. Execute opens its own connection unless a transaction is given;
 * with one, the command joins that transaction's connection, which is how SaveCouponApplications
 * groups many writes into one commit. Paged lists go through ReadList, which takes the rows from
 * the first result set and the total from the second.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Data access for coupons (coupon_tbl and its list view), the objects a coupon applies to or
    /// excludes (coupon_application_tbl and the product, catalog and taxonomy views), and the
    /// coupons applied to baskets and orders. Writes go through the coupon procedures; every value
    /// is a parameter. All methods return early or empty when commerce is disabled.
    /// </summary>
    public class CouponDal : CommerceDal
    {
        public CouponDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #region Add/Update/Delete

        /// <summary>Creates the coupon and returns its new id.</summary>
        public long Add(CouponData couponData)
        {
            // With commerce disabled no procedure runs and 0 comes back in place of an id.
            if (!IsCommerceEnabled())
            {
                return 0;
            }
            object id = Execute(PROC_COUPON_CREATE, null, command =>
            {
                // The id goes in as an output parameter seeded with couponData.Id. The read lambda
                // returns that parameter's value after the procedure has run, and Convert.ToInt64
                // turns it into the result; couponData.Id itself is not updated here.
                command.Parameters.Add(OutParameter("couponid", couponData.Id, DbType.Int64, 8));
                AddCouponParameters(command, couponData);
            }, command => command.Parameters["couponid"].Value);
            return Convert.ToInt64(id);
        }

        public void Update(CouponData couponData)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            Execute(PROC_COUPON_UPDATE, null, command =>
            {
                // Same parameter set as Add, except that the id is an input naming the coupon to
                // change instead of an output.
                command.Parameters.Add(InParameter("couponid", couponData.Id, DbType.Int64, 8));
                AddCouponParameters(command, couponData);
            });
        }

        /// <summary>Deletes the coupon; without force the procedure keeps a coupon that baskets or orders use.</summary>
        public void Delete(long couponId, bool force)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            Execute(PROC_COUPON_DELETE, null, command =>
            {
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("force", force, DbType.Boolean, 1));
            });
        }

        public void Deactivate(long couponId)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            Execute(PROC_COUPON_DEACTIVATE, null, command => command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8)));
        }

        #endregion

        #region Lists

        /// <summary>One page of coupons; sets criteria.PagingInfo.TotalRecords.</summary>
        public List<CouponData> GetCouponList(Criteria<CouponProperty> criteria)
        {
            if (!IsCommerceEnabled())
            {
                return new List<CouponData>();
            }
            // GetCouponColumnMap tells the criteria which view column stands for each
            // CouponProperty, and GetCouponFromReader builds one CouponData per row.
            return ReadList(criteria, GetCouponColumnMap(), View_CouponList, GetCouponFromReader);
        }

        /// <summary>
        /// One page of the objects of a type (products, catalogs or taxonomies) that coupons apply
        /// to or exclude.
        /// </summary>
        public List<T> GetCouponEntryList<T>(Criteria<CouponEntryProperty> criteria, EkEnumeration.CMSObjectTypes objectType) where T : CouponEntryData, new()
        {
            if (!IsCommerceEnabled())
            {
                return new List<T>();
            }
            // Product and Taxonomy pick their own views; any other object type, not only Catalog,
            // falls through to the catalog view.
            string view = objectType == EkEnumeration.CMSObjectTypes.Product ? View_CouponProduct
                : objectType == EkEnumeration.CMSObjectTypes.Taxonomy ? View_CouponTaxonomy
                : View_CouponCatalog;
            // ObjectType is taken from the argument, not from the row, so every item in the page
            // carries the requested type.
            return ReadList(criteria, GetCouponEntryColumnMap(), view, reader => new T
            {
                CouponId = EkFunctions.ReadDbLong(reader["CouponId"]),
                ObjectId = EkFunctions.ReadDbLong(reader["ObjectId"]),
                ObjectType = objectType,
                Title = EkFunctions.ReadDbString(reader["Title"]),
                Path = EkFunctions.ReadDbString(reader["Path"]),
                IsIncluded = EkFunctions.ReadDbBool(reader["IsIncluded"])
            });
        }

        public List<CouponData> GetCouponsAppliedToBasket(long basketId)
        {
            // Both applied-coupon lists share ReadCoupons; they differ only in the procedure and
            // in the name of its single id parameter.
            return ReadCoupons(PROC_COUPON_GETFORBASKET, "basketid", basketId);
        }

        public List<CouponData> GetCouponsAppliedToOrder(long orderId)
        {
            return ReadCoupons(PROC_COUPON_GETFORORDER, "orderid", orderId);
        }

        #endregion

        #region Applications

        /// <summary>Links the coupon to an object, as included or excluded.</summary>
        public void AddCouponToObject(CouponEntryData couponEntryData)
        {
            // Passing no transaction makes the private overload run on a connection of its own.
            AddCouponToObject(couponEntryData, null);
        }

        /// <summary>Replaces each listed object's link with the entry given for it.</summary>
        public void SaveCouponApplications(long couponId, List<CouponEntryData> couponEntryList)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            using (CmsTransactionManager transactionManager = BeginTransaction())
            {
                foreach (CouponEntryData entry in couponEntryList)
                {
                    // The entry's own CouponId is overwritten, so the couponId argument decides
                    // which coupon every link belongs to.
                    entry.CouponId = couponId;
                    // Deleting the object's existing link of this type first means the entry's
                    // included flag replaces that link instead of being added beside it. Both
                    // statements run on the shared transaction's connection.
                    ExecuteText("DELETE FROM " + Tbl_CouponApplication + " WHERE CouponId = @couponid AND ObjectId = @objectid AND ObjectType = @objecttype",
                        transactionManager.Transaction, couponId, entry.ObjectId, entry.ObjectType);
                    AddCouponToObject(entry, transactionManager.Transaction);
                }
                // Commit is reached only after every entry's delete and add succeeded; an
                // exception skips it and leaves the transaction to the manager's disposal. An
                // empty list commits an empty transaction, and a null list throws at the foreach.
                transactionManager.Commit();
            }
        }

        /// <summary>Removes the coupon's links of the object type, except those of the ids in exclusionIdList.</summary>
        public void DeleteCouponApplications(long couponId, IEnumerable<long> exclusionIdList, EkEnumeration.CMSObjectTypes objectType)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            // A null exclusion list counts as empty, which removes every link of the coupon for
            // that object type. Duplicate ids stay in the list and each gets its own parameter,
            // which changes nothing in the result.
            List<long> kept = (exclusionIdList ?? Enumerable.Empty<long>()).ToList();
            using (DbConnection connection = GetInitializedDBConnection())
            using (DbCommand command = GetInitializedDBCommand(connection))
            {
                command.CommandType = CommandType.Text;
                string sql = "DELETE FROM " + Tbl_CouponApplication + " WHERE CouponId = @couponid AND ObjectType = @objecttype";
                if (kept.Count > 0)
                {
                    // Each kept id gets a numbered parameter. For example, ids 5 and 9 append "
                    // AND ObjectId NOT IN (@kept0, @kept1)", with kept0 = 5 and kept1 = 9.
                    sql += " AND ObjectId NOT IN (" + string.Join(", ", kept.Select((id, i) => "@kept" + i)) + ")";
                    for (int i = 0; i < kept.Count; i++)
                    {
                        command.Parameters.Add(InParameter("kept" + i, kept[i], DbType.Int64, 8));
                    }
                }
                command.CommandText = sql;
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("objecttype", (int)objectType, DbType.Int32, 4));
                // Opened only after the text and all parameters are set. This method builds its
                // own command instead of going through Execute, so it never joins a caller's
                // transaction and its errors are not logged here.
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        public bool IsCouponAppliedToObject(long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            // Count gives 0 when commerce is disabled, so the answer is then false.
            return Count("SELECT COUNT(*) FROM " + Tbl_CouponApplication + " WHERE CouponId = @couponid AND ObjectId = @objectid AND ObjectType = @objecttype", couponId, objectId, objectType) > 0;
        }

        /// <summary>Asks the validation procedure whether the coupon can be used now (for the product, unless productId is -1).</summary>
        public bool ValidateCoupon(long couponId, long productId)
        {
            if (!IsCommerceEnabled())
            {
                return false;
            }
            // ExecuteScalar gives the first column of the procedure's first row, which is read as
            // a boolean.
            object result = Execute(PROC_COUPON_VALIDATE, null, command =>
            {
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("productid", productId, DbType.Int64, 8));
            }, command => command.ExecuteScalar());
            return EkFunctions.ReadDbBool(result);
        }

        public bool IsCouponApplicabletoSubscriptions(long couponId)
        {
            if (!IsCommerceEnabled())
            {
                return false;
            }
            // Same pattern as ValidateCoupon: one id in, one scalar read as a boolean.
            object result = Execute(Proc_Coupon_IsApplicableToSubscriptions, null,
                command => command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8)),
                command => command.ExecuteScalar());
            return EkFunctions.ReadDbBool(result);
        }

        public bool IsCouponUsedForOrder(long couponId)
        {
            // This text and the basket one below use only @couponid; Count still adds objectid and
            // objecttype because it sends all three parameters on every call, here with zeros.
            return Count("SELECT COUNT(*) FROM " + Tbl_order_coupon_tbl + " WHERE CouponId = @couponid", couponId, 0, 0) > 0;
        }

        public bool IsCouponUsedForBasket(long couponId)
        {
            return Count("SELECT COUNT(*) FROM " + Tbl_basket_coupon_tbl + " WHERE CouponId = @couponid", couponId, 0, 0) > 0;
        }

        public void ApplyCouponToBasket(long couponId, long basketId)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            Execute(PROC_COUPON_APPLYTOBASKET, null, command =>
            {
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("basketid", basketId, DbType.Int64, 8));
            });
        }

        public void RemoveCouponFromBasket(long couponId, long basketId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            // The transaction may be null, in which case Execute runs on its own connection; with
            // one, the removal becomes part of the caller's unit of work.
            Execute(PROC_COUPON_REMOVEFROMBASKET, transaction, command =>
            {
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("basketid", basketId, DbType.Int64, 8));
            });
        }

        public void ApplyCouponToOrder(long couponId, long orderId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            // The order link follows the same transaction rule as RemoveCouponFromBasket.
            Execute(Proc_Coupon_ApplyToOrder, transaction, command =>
            {
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("orderid", orderId, DbType.Int64, 8));
            });
        }

        #endregion

        #region Helpers

        private void AddCouponToObject(CouponEntryData couponEntryData, IDbTransaction transaction)
        {
            // Checked here as well because the public AddCouponToObject reaches this overload
            // without a check of its own.
            if (!IsCommerceEnabled())
            {
                return;
            }
            Execute(Proc_Coupon_AddToObject, transaction, command =>
            {
                command.Parameters.Add(InParameter("couponid", couponEntryData.CouponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("objectid", couponEntryData.ObjectId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("objecttype", (int)couponEntryData.ObjectType, DbType.Int32, 4));
                command.Parameters.Add(InParameter("isincluded", couponEntryData.IsIncluded, DbType.Boolean, 1));
            });
        }

        private void AddCouponParameters(DbCommand command, CouponData couponData)
        {
            // A null Code or Description is sent as an empty string. Enum values go as their int
            // values, and the sizes given are 50 and 255 characters for the two texts.
            command.Parameters.Add(InParameter("code", couponData.Code ?? "", DbType.String, 50));
            command.Parameters.Add(InParameter("description", couponData.Description ?? "", DbType.String, 255));
            command.Parameters.Add(InParameter("currencyid", couponData.CurrencyId, DbType.Int32, 4));
            command.Parameters.Add(InParameter("coupontype", (int)couponData.CouponType, DbType.Int32, 4));
            command.Parameters.Add(InParameter("discounttype", (int)couponData.DiscountType, DbType.Int32, 4));
            command.Parameters.Add(InParameter("discountvalue", couponData.DiscountValue, DbType.Decimal, 16));
            command.Parameters.Add(InParameter("startdate", couponData.StartDate, DbType.DateTime, 8));
            command.Parameters.Add(InParameter("expirationdate", couponData.ExpirationDate, DbType.DateTime, 8));
            command.Parameters.Add(InParameter("applyonetime", couponData.ApplyOneTime, DbType.Boolean, 1));
            command.Parameters.Add(InParameter("maximumuses", couponData.MaximumUses, DbType.Int32, 4));
            command.Parameters.Add(InParameter("minimumamount", couponData.MinimumAmount, DbType.Decimal, 16));
            command.Parameters.Add(InParameter("maximumamount", couponData.MaximumAmount, DbType.Decimal, 16));
            command.Parameters.Add(InParameter("appliestoquantity", couponData.AppliesToQuantity, DbType.Boolean, 1));
            command.Parameters.Add(InParameter("isactive", couponData.IsActive, DbType.Boolean, 1));
            command.Parameters.Add(InParameter("iscombinable", couponData.IsCombinable, DbType.Boolean, 1));
            command.Parameters.Add(InParameter("isredeemable", couponData.IsRedeemable, DbType.Boolean, 1));
            command.Parameters.Add(InParameter("isapplicabletosubscriptions", couponData.IsApplicabletoSubscriptions, DbType.Boolean, 1));
        }

        private static CouponData GetCouponFromReader(DbDataReader reader)
        {
            // UseCount is read from the row but AddCouponParameters sends no use count, so saving
            // a coupon never passes one. Missing decimal amounts read as 0.00.
            return new CouponData
            {
                Id = EkFunctions.ReadDbLong(reader["CouponId"]),
                Code = EkFunctions.ReadDbString(reader["Code"]),
                Description = EkFunctions.ReadDbString(reader["Description"]),
                CurrencyId = EkFunctions.ReadDbWholeNumber(reader["CurrencyId"]),
                CouponType = (EkEnumeration.CouponType)EkFunctions.ReadDbWholeNumber(reader["CouponType"]),
                DiscountType = (EkEnumeration.CouponDiscountType)EkFunctions.ReadDbWholeNumber(reader["DiscountType"]),
                DiscountValue = EkFunctions.ReadDbDecimal(reader["DiscountValue"], 0.00M),
                StartDate = EkFunctions.ReadDbDate(reader["StartDate"]),
                ExpirationDate = EkFunctions.ReadDbDate(reader["ExpirationDate"]),
                ApplyOneTime = EkFunctions.ReadDbBool(reader["ApplyOneTime"]),
                MaximumUses = EkFunctions.ReadDbWholeNumber(reader["MaximumUses"]),
                UseCount = EkFunctions.ReadDbWholeNumber(reader["UseCount"]),
                MinimumAmount = EkFunctions.ReadDbDecimal(reader["MinimumAmount"], 0.00M),
                MaximumAmount = EkFunctions.ReadDbDecimal(reader["MaximumAmount"], 0.00M),
                AppliesToQuantity = EkFunctions.ReadDbBool(reader["AppliesToQuantity"]),
                IsActive = EkFunctions.ReadDbBool(reader["IsActive"]),
                IsCombinable = EkFunctions.ReadDbBool(reader["IsCombinable"]),
                IsRedeemable = EkFunctions.ReadDbBool(reader["IsRedeemable"]),
                IsApplicabletoSubscriptions = EkFunctions.ReadDbBool(reader["IsApplicabletoSubscriptions"])
            };
        }

        private static Dictionary<CouponProperty, string> GetCouponColumnMap()
        {
            // Each CouponProperty maps to the column spelled like its name; only Id is renamed, to
            // CouponId, to match the view.
            Dictionary<CouponProperty, string> map = Enum.GetValues(typeof(CouponProperty)).Cast<CouponProperty>().ToDictionary(p => p, p => p.ToString());
            map[CouponProperty.Id] = "CouponId";
            return map;
        }

        private static Dictionary<CouponEntryProperty, string> GetCouponEntryColumnMap()
        {
            // Entry properties keep their names as column names with no exceptions, and the same
            // map serves all three entry views.
            return Enum.GetValues(typeof(CouponEntryProperty)).Cast<CouponEntryProperty>().ToDictionary(p => p, p => p.ToString());
        }

        private List<TItem> ReadList<TItem, TProperty>(Criteria<TProperty> criteria, Dictionary<TProperty, string> columnMap, string view, Func<DbDataReader, TItem> read)
        {
            List<TItem> list = new List<TItem>();
            using (DbConnection connection = GetInitializedDBConnection())
            using (DbCommand command = GetInitializedDBCommand(connection))
            {
                // The command, the column map and the view name all go to criteria.PopulateCommand
                // before the connection is opened.
                criteria.PopulateCommand(command, columnMap, view);
                connection.Open();
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(read(reader));
                    }
                    // The total is set only when a second result set exists, has a row and the
                    // criteria carry PagingInfo; otherwise TotalRecords keeps its previous value.
                    // GetInt32 needs that first column to be an int.
                    if (reader.NextResult() && reader.Read() && criteria.PagingInfo != null)
                    {
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            return list;
        }

        private List<CouponData> ReadCoupons(string proc, string idName, long id)
        {
            List<CouponData> coupons = new List<CouponData>();
            if (!IsCommerceEnabled())
            {
                return coupons;
            }
            // The read lambda fills the coupons list captured from this method while the reader is
            // open.
            Execute(proc, null, command => command.Parameters.Add(InParameter(idName, id, DbType.Int64, 8)), command =>
            {
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        coupons.Add(GetCouponFromReader(reader));
                    }
                }
                // Execute requires a return value; null is returned and ignored because the result
                // is already in coupons.
                return null;
            });
            return coupons;
        }

        private int Count(string sql, long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            if (!IsCommerceEnabled())
            {
                return 0;
            }
            using (DbConnection connection = GetInitializedDBConnection())
            using (DbCommand command = GetInitializedDBCommand(connection))
            {
                // Count builds its own command, so like DeleteCouponApplications it never joins a
                // transaction and does not log errors.
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("objectid", objectId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("objecttype", (int)objectType, DbType.Int32, 4));
                connection.Open();
                // COUNT(*) comes back as a scalar that Convert.ToInt32 turns into the count.
                return Convert.ToInt32(command.ExecuteScalar());
            }
        }

        private void ExecuteText(string sql, IDbTransaction transaction, long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            Execute(sql, transaction, command =>
            {
                // Execute sets StoredProcedure before calling setParameters, so switching to Text
                // here wins; the SQL string travels through the proc argument.
                command.CommandType = CommandType.Text;
                command.Parameters.Add(InParameter("couponid", couponId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("objectid", objectId, DbType.Int64, 8));
                command.Parameters.Add(InParameter("objecttype", (int)objectType, DbType.Int32, 4));
            });
        }

        private void Execute(string proc, IDbTransaction transaction, Action<DbCommand> setParameters)
        {
            // Runs the command for its side effects only; the number of affected rows is
            // discarded.
            Execute(proc, transaction, setParameters, command => command.ExecuteNonQuery());
        }

        /// <summary>
        /// Runs a stored procedure (or text a caller sets) on its own connection, or on the
        /// transaction's connection when one is given, and gives what <paramref name="run"/> reads.
        /// </summary>
        private object Execute(string proc, IDbTransaction transaction, Action<DbCommand> setParameters, Func<DbCommand, object> run)
        {
            try
            {
                // Without a transaction a new connection is created and disposed; with one, the
                // using holds null, which is skipped on dispose, and the command borrows the
                // transaction's connection.
                using (DbConnection connection = transaction == null ? GetInitializedDBConnection() : null)
                using (DbCommand command = GetInitializedDBCommand(transaction == null ? connection : transaction.Connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = proc;
                    setParameters(command);
                    if (transaction != null)
                    {
                        // The transaction must be a DbTransaction, or this cast throws
                        // InvalidCastException. Its connection is expected to be open already,
                        // since Open is called only on the path without a transaction.
                        command.Transaction = (DbTransaction)transaction;
                    }
                    else
                    {
                        // Opened after the parameters are set, just before run executes the
                        // command.
                        connection.Open();
                    }
                    return run(command);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw rethrows the same exception with its original stack trace after
                // logging, so callers see the original failure.
                throw;
            }
        }

        #endregion
    }
}
