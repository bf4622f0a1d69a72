/*
 * Carries one row of a best-selling products report: a product's id and title with the quantity
 * sold and the value of those sales, set through the constructor or the setters. Left unset, the
 * title is empty, the value is 0.00, and the id and count are zero.
 */
using System;

namespace Jallavik.Cms.Commerce.Reporting
{
    [Serializable()]
    public class OrderTopProductData
    {
        private long productid;
        private int totalsold;
        private string producttitle = "";
        private decimal totalvalue = 0.00M; 

        public OrderTopProductData()
        {

        }

        /// <summary>
        /// The title comes before the product id in this parameter list.
        /// </summary>
        public OrderTopProductData(string productTitle, long productId, int totalSold, decimal totalValue)
        {
            this.producttitle = productTitle;
            this.productid = productId;
            this.totalsold = totalSold;
            this.totalvalue = totalValue;
        }

        public string Title
        {
            get { return this.producttitle; }
            set { this.producttitle = value; }
        }

        public long ProductId
        {
            get { return this.productid; }
            set { this.productid = value; }
        }

        public int TotalSold
        {
            get { return this.totalsold; }
            set { this.totalsold = value; }
        }

        public decimal TotalValue
        {
            get { return this.totalvalue; }
            set { this.totalvalue = value; }
        }
    }
}
