/*
 * Hands an order's data to event handlers; the constructor fixes it, and Order exposes it
 * read-only.
 */
using System;
using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Controls
{
    public class PostOrderEventArgs : System.EventArgs
    {
        private OrderData _orderData;
        public PostOrderEventArgs(OrderData orderData)
        {
            this._orderData = orderData;
        }

        public OrderData Order
        {
            get
            {
                return this._orderData;
            }
        }

    }
}
