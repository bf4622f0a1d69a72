using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Web.SessionState;
using System.Web.UI;
using Jallavik.Cms.Commerce.PaymentMethods;
using Jallavik.Cms.Common;
using Jallavik.Cms.Tests;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    public class PayPalCheckoutTests
    {
        private static readonly System.Lazy<CheckoutProbe> Site = new System.Lazy<CheckoutProbe>(() => SiteDomain.Start<CheckoutProbe>());

        /// <summary>
        /// A buyer back from PayPal (its token and payer id in the session, beside the request
        /// information the site keeps there after a visitor's first request): the checkout's PayPal
        /// step asks the site's PayPal for the express checkout's details, is told that nothing is
        /// paid, and takes no payer or address from it.
        /// </summary>
        [Fact]
        public void ThePayPalStepIsRefusedAsUnpaid()
        {
            string[] step = Site.Value.PayPalStep("EC-7TX", "PAYER42");

            Assert.Equal(new[] { "Failure", "<paypalInfo></paypalInfo>" }, new[] { step[0], step[2] });
            Assert.NotEmpty(step[1]);
        }

        /// <summary>Without a payer id in the session, the step does not ask PayPal.</summary>
        [Fact]
        public void WithoutAPayerPayPalIsNotAsked()
        {
            Assert.Equal(new[] { "not asked", string.Empty, "<paypalInfo></paypalInfo>" }, Site.Value.PayPalStep("EC-7TX", string.Empty));
        }

        public class CheckoutProbe : SiteProbe
        {
            public string[] PayPalStep(string token, string payerId)
            {
                var page = new StepPage();
                var context = new HttpContext(new SimpleWorkerRequest("checkout.aspx", string.Empty, new StringWriter())) { Handler = page };
                SessionStateUtility.AddHttpSessionStateToContext(context, new HttpSessionStateContainer("s", new SessionStateItemCollection(), new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
                context.Session["EkRequestInformation"] = new EkRequestInformation { SitePath = "/", ApplicationPath = "/WorkArea/", ContentLanguage = 1033, DefaultContentLanguage = 1033 };
                HttpContext.Current = context;
                try
                {
                    string[] step = null;
                    page.Step = () =>
                    {
                        var checkout = new PayPalCheckout { Page = page };
                        string visitor = Jallavik.Cms.CommonApi.GetVisitorID(page);
                        context.Session["jallavik_ecommerce_checkout__paypal_token" + visitor] = token;
                        context.Session["jallavik_ecommerce_checkout__paypal_payerid" + visitor] = payerId;
                        PayPalResponse answer = null;
                        checkout.PayPalResponseEvent += (sender, e) => answer = e.PayPalResponse;
                        string mode = "BillingInfo";
                        string xml = checkout.PayPalXml(ref mode);
                        step = answer == null ? new[] { "not asked", string.Empty, xml } : new[] { answer.Ack.ToString(), answer.Message, xml };
                    };
                    page.ProcessRequest(context);
                    return step;
                }
                finally
                {
                    HttpContext.Current = null;
                }
            }
        }

        /// <summary>A page whose load runs the step, the checkout's page while it runs.</summary>
        private class StepPage : Page
        {
            public System.Action Step;

            protected override void OnLoad(System.EventArgs e)
            {
                base.OnLoad(e);
                Step();
            }
        }

        private class PayPalCheckout : Checkout
        {
            public string PayPalXml(ref string mode)
            {
                return CreateXmlForPayPal(ref mode);
            }
        }
    }
}
