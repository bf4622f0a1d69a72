using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Design;
using System.Globalization;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.API;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Contracts;
using Jallavik.Cms.Site;
using Jallavik.Cms.WebSearch;
using Jallavik.Cms.WebSearch.SearchData;
using System.IO;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Server control that enables site visitors to locate eCommerce products via a full-text search field. 
    /// </summary>
    [DefaultProperty("CatalogId")]
    [ToolboxData("<{0}:ProductSearch runat=server></{0}:ProductSearch>")]
    [Obsolete]
    public class ProductSearch : ECommerceControl, ICallbackEventHandler
    {
        #region Members and Enums

        #region not used right now or used once

        #region static members

        #endregion

        #region private members

        private bool _enableAdvancedLink = true;
        private bool _showSearchBoxAlways = true;
        private bool _showCustomSummary;
        private bool _showTaxCategory;
        private bool _recursive = true;
        private bool _isInWorkArea;
        private int _currentPage = 1;
        private long _catalogId;
        private int _maxCharacters = 50;
        private int _textBoxSize = 0;
        private int _nMaxTeaserLength = 100;
        private int _pageSize = 10;
        private int _startCount = 0;
        private int _endCount = 0;
        private int _resultCount = 0;
        private string _searchText = null;
        private double _timeTaken = 0.0;
        private string _callbackresult = "";
        private string _stylesheet = string.Empty;
        private string _action = string.Empty;
        private string _orderDirection = "Descending";
        private string _buttonImgSrc = "";
        private string _buttonText = "res_srch_btn";
        private string _resultTagId = "__ecmsearchresult";
        private string[] _taxCategories = null;
        private WebSearchOrder _orderBy = WebSearchOrder.DateModified;
        private string _CustomOrderBy = "";
        private string _searchCategories = "";
        private string _categoryXml = "";
        private string _taxonomySrchHandler = "EkProductSearch.DoTaxonomySearch();";
        private DataTable _table = null;
        private DataTable m_suggestedResultTable = null;

        private string _errorMessage = String.Empty;
        private string _ajaxImage = string.Empty;
        private string _templateCart = string.Empty;
        private string _templateProduct = string.Empty;
        private string _dynamicProductParameter = "id";
        private Jallavik.Cms.WebSearch.SearchData.TaxCategoryOperator _taxonomyOperator;
        private bool _postbackSearch;

        private List<Jallavik.Cms.WebSearch.SearchData.EComSearchResponseData> _searchResponseList = new List<Jallavik.Cms.WebSearch.SearchData.EComSearchResponseData>();
        private ItemLinkTargets _itemLinkTarget;

        private ProductSearch.BasicSearchTypes m_BasicSearchType = ProductSearch.BasicSearchTypes.Site;

        private List<long> _catalogEntryIds = null;
        private Dictionary<long, Dictionary<long, RecurrenceData>> _recurrenceInfo = null;
        private Jallavik.Cms.Search.Expressions.Expression advancedUIQueries = null;
        #endregion

        #region protected members

        #endregion

        #endregion

        #region constructor

        /// <summary>
        /// Creates a new instance of server control 
        /// </summary>
        public ProductSearch()
        {
            this.WrapTag = "Div";
            this.ControlName = "ProductSearch";
            this.DisplayXslt = "ProductSearch.xsl";
            this._stylesheet = EkWebControl.GetFilenameFromPath(GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.ProductSearchCss));
            this.LoadingImage = "ajax-loader_circle_lg.gif"; 
          
        }
        #endregion

        #region private methods
        private string GetAdvancedSearch()
        {
            StringBuilder HTML = new StringBuilder();
            string advSrchStr = string.Empty;
            HTML.Append("<div style=\"display: block;\">");
            HTML.Append("<fieldset class=\"findResults\">");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<legend>" + Connection.api.EkMsgRef.GetMessage("lbl advanced search find results label") + "</legend>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<ul>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<li>");
            HTML.Append(System.Environment.NewLine);
            advSrchStr = string.Format(Connection.api.EkMsgRef.GetMessage("lbl advanced search all words"), "<b>", "</b>");
            HTML.Append("<span><label for=\"ecm_q\">" + advSrchStr + "</label></span>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input name=\"ecm_q\" id=\"ecm_q\" type=\"text\" onkeypress=\"return EkProductSearch.validateKey(event);\" class=\"stext\" value=\"\" />");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("</li><li>");
            HTML.Append(System.Environment.NewLine);
            advSrchStr = string.Format(Connection.api.EkMsgRef.GetMessage("lbl avanced search exact phrase"), "<b>", "</b>");
            HTML.Append("<span><label for=\"ecm_epq\">" + advSrchStr + "</label></span>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input name=\"ecm_epq\" id=\"ecm_epq\" onkeypress=\"return EkProductSearch.validateKey(event);\" class=\"stext\" type=\"text\" value=\"\" />");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("</li><li>");
            HTML.Append(System.Environment.NewLine);
            advSrchStr = string.Format(Connection.api.EkMsgRef.GetMessage("lbl advanced search at least words"), "<b>", "</b>");
            HTML.Append("<span><label for=\"ecm_oq\">" + advSrchStr + "</label></span>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input name=\"ecm_oq\" id=\"ecm_oq\" onkeypress=\"return EkProductSearch.validateKey(event);\" class=\"stext\"  type=\"text\" value=\"\" />");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("</li><li>");
            HTML.Append(System.Environment.NewLine);
            advSrchStr = string.Format(Connection.api.EkMsgRef.GetMessage("lbl advanced search without words"), "<b>", "</b>");
            HTML.Append("<span><label for=\"ecm_eq\">" + advSrchStr + "</label></span>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input name=\"ecm_eq\" id=\"ecm_eq\" onkeypress=\"return EkProductSearch.validateKey(event);\" class=\"stext\" type=\"text\" value=\"\" />");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("</li>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("</ul>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("</fieldset>");
            HTML.Append("</div>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<fieldset class=\"searchFilters\">");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<legend>" + Connection.api.EkMsgRef.GetMessage("lbl advanced search filter results label") + "</legend>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<ul id=\"parentForFilters\"><li id=\"parentForFiltersError\">" + Connection.api.EkMsgRef.GetMessage("lbl advanced search filter results error label") + "</li></ul>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<p><input type=\"button\" class=\"addFilter\" value=\"" + Connection.api.EkMsgRef.GetMessage("lbl add filter") + "\" onclick=\"EkProductSearch.addMeta('notinit');\" /></p>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("</fieldset>");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input type=\"button\" class=\"advancedSubmit\" onclick=\"ClearTaxonomySearch();__LoadSearchResult(EkProductSearch.getArguements(),'control=" + ResultTagId + "&amp;__ecmcurrentpage=1');\" name=\"ecmsubmit\" value=\"" + LocalizeString(this.ButtonText) + "\"  />");
            HTML.Append(System.Environment.NewLine);
            return HTML.ToString();
        }
        #endregion

        #region fill methods
        private string GetHiddenInputFields(string folderID, int languageID)
        {
            StringBuilder HTML = new StringBuilder();
            HTML.Append("<input type=\"hidden\" name=\"ecmsearchtext\" id=\"ecmsearchtext\" size=\"30\" maxlength=\"255\" />");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input type=\"hidden\" name=\"ecmstartingfolder\" id=\"ecmstartingfolder\" value=\"" + folderID + "\" size=\"30\" maxlength=\"255\" />");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input type=\"hidden\" name=\"ecmrecursive\" id=\"ecmrecursive\" value=\"1\" size=\"30\" maxlength=\"2048\" />");
            HTML.Append(System.Environment.NewLine);
            HTML.Append("<input type=\"hidden\" name=\"ecmsearchmode\" id=\"ecmsearchmode\" value=\"normal\" size=\"30\" maxlength=\"32\" />");
            HTML.Append(System.Environment.NewLine);
            if (HttpContext.Current != null && HttpContext.Current.Request != null)
            {
                HTML.Append("<input type=\"hidden\" name=\"ecmsearchpage\" id=\"ecmsearchpage\" value=\"" + System.IO.Path.GetFileName(HttpContext.Current.Request.CurrentExecutionFilePath) + this.CatalogId.ToString() + "\" size=\"30\" maxlength=\"32\" />");
            }

            if (this.ButtonText.Length == 0)
            {
                this.ButtonText = RES_SEARCH_BTN;
            }
            HTML.Append("<input type=\"hidden\" name=\"ecmSearchForTypes\" id=\"ecmSearchForTypes\" value=\"products\" size=\"30\" maxlength=\"32\" />");

            if (!DesignTime && !ShowSearchBoxAlways)
            {
                HTML.Append("<input type=\"hidden\" name=\"ecmBasicKeywords\" id=\"ecmBasicKeywords\" />");
            }
            HTML.Append("<input type=\"hidden\" name=\"ecmDefaultAdvText\" id=\"ecmDefaultAdvText\" value=\"" + Connection.api.EkMsgRef.GetMessage("lbl advanced search header") + "\" />");
            HTML.Append("<input type=\"hidden\" name=\"ecmShowTaxCategory\" id=\"ecmShowTaxCategory\" value=\"" + this.ShowCategories.ToString() + "\" size=\"30\" maxlength=\"32\" />");
            HTML.Append("<input type=\"hidden\" name=\"ecmSelTaxCategory\" id=\"ecmSelTaxCategory\" />");
            HTML.Append("<input type=\"hidden\" name=\"ecmTaxonomySearch\" id=\"ecmTaxonomySearch\" />");

            if(!_postbackSearch)
            {
                HTML.Append("<input type=\"hidden\" name=\"ecmpostbacksearch\" id=\"ecmpostbacksearch\" size=\"30\" maxlength=\"32\" />");
                
            }
            else
            {
                HTML.Append("<input type=\"hidden\" name=\"ecmpostbacksearch\" id=\"ecmpostbacksearch\" size=\"30\" maxlength=\"32\" value = \"true\"/>");
                if (ShowSearchBoxAlways)
                {
                    HTML.Append("<input type=\"hidden\" name=\"ecmsearchui\" id=\"ecmsearchui\" size=\"30\" maxlength=\"32\" value = \"true\"/>");
                }
                else
                {
                    HTML.Append("<input type=\"hidden\" name=\"ecmsearchui\" id=\"ecmsearchui\" size=\"30\" maxlength=\"32\" value = \"false\"/>");
                }
            }

            HTML.Append("<input type=\"hidden\" name=\"ecmResultTagId\" id=\"ecmResultTagId\" value =\"" + ResultTagId + "\"/>");
            return HTML.ToString();
        }
        #endregion

        #region helper functions
        private string GetSearchBox(string folderID, int languageID)
        {
            int txtBoxWidth = 30;
            int txtBoxMaxChar = 50;
            CheckAdvanced();

            if (this.TextBoxSize > 0)
            {
                txtBoxWidth = TextBoxSize;
            }
            if (this.MaxCharacters > 0)
            {
                txtBoxMaxChar = MaxCharacters;
            }
            StringBuilder html = new StringBuilder();
            if (!DesignTime && ShowSearchBoxAlways)
            {
                html.Append("<input class=\"basicSearchTerms\" type=\"text\" onkeypress=\"return EkProductSearch.validateKey(event);\" maxlength=\"" + txtBoxMaxChar + "\" size=\"" + txtBoxWidth + "\" name=\"ecmBasicKeywords\" id=\"ecmBasicKeywords\" />");
            }
            if (ShowSearchBoxAlways)
            {
                if (this.ButtonImgSrc.Length > 0)
                {
                    html.Append("<input class=\"basicSearchSubmit\" type=\"image\" onclick=\"ClearTaxonomySearch();__LoadSearchResult(EkProductSearch.getArguements(),'__ecmcurrentpage=1');return false;\" src=\"" + this.ButtonImgSrc + "\" name=\"ecmsubmit\" title=\"" + LocalizeString(this.ButtonText) + "\" />");
                }
                else
                {
                    html.Append("<input class=\"basicSearchSubmit\" type=\"button\" onclick=\"ClearTaxonomySearch();__LoadSearchResult(EkProductSearch.getArguements(),'__ecmcurrentpage=1');\" name=\"ecmsubmit\" value=\"" + LocalizeString(this.ButtonText) + "\" />");
                }
            }

            if (ShowCategories)
            {
                html.Append("<p id=\"JallavikCategorySearchToggle\" style=\"display:none;cursor:pointer;cursor:hand\" onclick=\"JallavikToggleCategorySearch();\">Filter by Category</p>");
                html.Append(System.Environment.NewLine);
                html.Append("<fieldset id=\"JallavikCategorySearch\" style=\"display:none;\">");
                html.Append(System.Environment.NewLine);
                html.Append("<legend>");
                html.Append("Categories");
                html.Append(System.Environment.NewLine);
                html.Append("</legend>");
                html.Append(System.Environment.NewLine);
                html.Append(System.Environment.NewLine);
                html.Append("<div id =\"divCategory\">");
                html.Append(System.Environment.NewLine);
                html.Append("<div id =\"divTreePane\">");
                html.Append(System.Environment.NewLine);
                html.Append("</div>");
                html.Append(System.Environment.NewLine);
                html.Append("</div>");
                html.Append(System.Environment.NewLine);
                html.Append("</fieldset>");
            }
            html.Append("<div id=\"LoadingLabel\">&nbsp;</div>");
            return html.ToString();
        }

        #endregion

        #region protected methods

        #region initialize
        private bool CheckAdvanced()
        {
            if (HttpContext.Current != null && HttpContext.Current.Request != null)
            {
                if (HttpContext.Current.Request.Form != null)
                {
                    if (HttpContext.Current.Request.Form["__CALLBACKID"] != null)
                    {
                        if (HttpContext.Current.Request.Form["__CALLBACKID"] != "")
                        {
                            System.Collections.Specialized.NameValueCollection _postbackData = new System.Collections.Specialized.NameValueCollection();
                            _postbackData = HttpContext.Current.Request.Form;
                            System.Collections.Specialized.NameValueCollection qs = System.Web.HttpUtility.ParseQueryString(HttpContext.Current.Request.Form["__CALLBACKPARAM"]);
                            string searchmode = qs["ecmsearchmode"];
                            if (searchmode == "advanced")
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        private string GetColumnValue(int rowIndex, string columnName, string defaultValue)
        {
            string inValue = defaultValue;
            try
            {
                if (_table != null && _table.Rows != null && _table.Columns != null)
                {
                    if (_table.Columns.Contains(columnName))
                    {
                        if (!System.Convert.IsDBNull(_table.Rows[rowIndex][columnName]))
                        {
                            inValue = System.Convert.ToString(_table.Rows[rowIndex][columnName]);
                        }
                    }
                }
            }
            catch (Exception)
            {
                inValue = defaultValue;
            }
            return inValue;
        }

        /// <summary>
        /// Runs the search for a posted search form.
        /// </summary>
        private void ReadAll()
        {
            try
            {
                if (!DesignTime)
                {
                    bool isPostBack = false;
                    try
                    {
                        isPostBack = CheckForPostback();
                    }
                    catch
                    {
                        isPostBack = false;
                    }
                    if (isPostBack)
                    {
                        NameValueCollection postbackData = new NameValueCollection();
                        postbackData = HttpContext.Current.Request.Form;
                        if (postbackData["ecmsearchtext"] == "" && postbackData["ecmBasicKeywords"] != null)
                        {
                            if (postbackData["ecmstartingfolder"] != null)
                            {
                                long startingFolder = System.Convert.ToInt64(postbackData["ecmstartingfolder"]);
                                if (startingFolder > 0)
                                {
                                    this.CatalogId = startingFolder;
                                }
                            }
                            DoSearch(1, postbackData["ecmBasicKeywords"], "products");
                        }
                        else if (postbackData["ecmsearchtext"] != "")
                        {
                            DoSearch(1, postbackData["ecmsearchtext"], "products");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
        }

        /// <summary>
        /// Returns whether or not the page has been posted back by this (or another) web control.
        /// </summary>
        /// <returns>Boolean indicating a postback.</returns>
        /// <remarks>You should only check this at fill time.</remarks>
        private bool CheckForPostback()
        {
            bool inPostBack = false;
            bool searchForm = false;

            try
            {
                if (this.Page.IsPostBack)
                {
                    searchForm = true;
                }
                else
                {
                    if (this.Page.Request.Form.HasKeys() && this.Page.Request.Form["ecmBasicKeywords"] != null)
                    {
                        searchForm = true;
                    }
                }

                if (searchForm)
                {
                    if (null != this.Page.Request.Form["__ekSearchPost"])
                    {
                        if (this.Page.Request.Form["__ekSearchPost"].ToString() == "1")
                        {
                            inPostBack = true;
                        }
                    }
                    else
                    {
                        inPostBack = true;
                    }
                }
            }
            catch
            {
                inPostBack = false;
            }
            return inPostBack;
        }

        private string StripHtmlTags(string inText)
        {
            return System.Text.RegularExpressions.Regex.Replace(inText, "<(.|\\n)*?>", string.Empty);
        }

        private string LimitStringLength(string inText, int maxChars, bool enableElipsis)
        {
            StringBuilder ret = new StringBuilder();
            System.Collections.ArrayList tmp = new System.Collections.ArrayList();
            string m_strARCurrent;
            string m_cbMentionedElipsis;
            Boolean b_exitLoop = false;
            int nSpacePos, li = 0;
            int i = 0;
            int charCount = 0;

            if (maxChars > 0)
            {
                string[] arParts = inText.Split(new char[] { '<' });
                for (li = 0; li <= arParts.GetUpperBound(0); li++)
                {
                    m_strARCurrent = arParts[li];
                    if (li > 0)
                    {
                        nSpacePos = m_strARCurrent.IndexOf(">");
                        if (nSpacePos > -1)
                        {
                            tmp.Add("<" + m_strARCurrent.Substring(0, nSpacePos + 1));
                            if (0 < m_strARCurrent.Length)
                            {
                                string[] arWords = m_strARCurrent.Substring(nSpacePos + 1).Split(new char[] { ' ' });
                                if (0 < arWords[0].Length)
                                {
                                    tmp.Add(arWords[0]);
                                }
                                for (i = 1; i <= arWords.GetUpperBound(0); i++)
                                {
                                    tmp.Add(" " + arWords[i]);
                                }
                            }
                        }
                    }
                    else
                    {
                        tmp.Add(m_strARCurrent);
                    }
                }

                for (li = 0; li < tmp.Count; li++)
                {
                    m_strARCurrent = tmp[li].ToString();
                    if (-1 < m_strARCurrent.IndexOf("<"))
                    {
                        ret.Append(m_strARCurrent);
                    }
                    else if (!(b_exitLoop))
                    {
                        if (charCount + m_strARCurrent.Length < maxChars)
                        {
                            ret.Append(m_strARCurrent);
                            charCount += m_strARCurrent.Length;
                        }
                        else
                        {
                            b_exitLoop = true;
                            if ((charCount < maxChars) && (m_strARCurrent.Length > maxChars - charCount))
                            {
                                ret.Append(m_strARCurrent.Substring(0, maxChars - charCount));
                            }
                        }
                    }
                }
                if (b_exitLoop & enableElipsis)
                {
                    ret.Append("...");
                }
                m_cbMentionedElipsis = ret.ToString();
            }
            else
            {
                m_cbMentionedElipsis = inText;
            }
            ret = null;

            return (m_cbMentionedElipsis);
        }
        #endregion

        #region Datagrid/XSLT helpers

        /// <summary>
        /// Normalizes XML input.
        /// </summary>
        /// <param name="input">XML string to normalized.</param>
        /// <returns></returns>
        protected string EnhancedNormalizeXml(string input)
        {
            if (string.IsNullOrEmpty(input))
            {
                return string.Empty;
            }

            //Here are the common things that must be removed, in additional to what is already being done in NormalizeXml method. 
            input = input.Replace("<p>", "").Replace("</p>", "").Replace("&lt;p&gt;", "").Replace("&lt;/p&gt;", "");
            input = input.Replace("'", "").Replace("&#160;", "");
            return NormalizeXml(input);
        }

        /// <summary>
        /// Fully decodes and removes HTML tags from the input string.
        /// </summary>
        /// <param name="input">String to modify.</param>
        /// <returns>The decoded string, sans HTML tags.</returns>
        protected string FullyDecodeAndRemoveTags(string input)
        {
            string inframe = input;

            string original;
            do
            {
                // Save the string so we know when we finish. 
                original = inframe;

                // Decode the string, then remove HTML tags.
                inframe = this.StripHtmlTags(System.Web.HttpUtility.HtmlDecode(inframe));
            }
            while (!inframe.Equals(original));  // Keep doing it until we stop getting changes in the string.

            return inframe;
        }
        #endregion
        #region Add Javascript

        private void AddJavascript()
        {
            try
            {
                if (!Locked)
                {
                    try
                    {
                        Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikCommerceProductSearchHoverJs);
                        Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
                        Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikCommerceProductSearchJs);
                        if (ShowCategories)
                        {
                            Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikCommerceProductCategorySearchJs);
                        }
                    }
                    catch (Exception phsEx)
                    {
                        this.LogError(phsEx);
                    }
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion

        private void MakePropertyValSearch(System.Collections.Specialized.NameValueCollection PostBackData, ref string cacheKey)
        {
            advancedUIQueries = null;
            string metaType;
            string metaVal;
            string MTfield;
            long price;
            Jallavik.Cms.Search.Expressions.Expression Expr = null;
            Jallavik.Cms.Search.Expressions.Expression andedExpr = null;
            foreach (string key in PostBackData.AllKeys)
            {
                Jallavik.Cms.Search.Expressions.Expression tmpExpr;
                if (key.IndexOf("ecm_MT") >= 0)
                {

                    metaType = PostBackData[key];
                    MTfield = key.Replace("MT", "MV");
                    metaVal = PostBackData[MTfield];

                    if (!(metaVal.Trim() == "") && metaVal != "")
                    {
                        switch (metaType)
                        {
                            case ("@productpricebelow"):
                                {
                                    if (long.TryParse(metaVal, out price))
                                    {
                                        if (CheckOperatorExists(ref metaVal) == false)
                                        {
                                            Expr = new Jallavik.Cms.Search.Expressions.LessThanExpression(Jallavik.Cms.Search.SearchECommerceProperty.SalePrice, price);
                                        }
                                        else
                                        {
                                            Expr = new Jallavik.Cms.Search.Expressions.EqualsExpression(Jallavik.Cms.Search.SearchECommerceProperty.SalePrice, price);
                                        }
                                        andedExpr = ((andedExpr == null) ? Expr : (andedExpr & Expr));
                                    }
                                    if (cacheKey == "")
                                    {
                                        cacheKey = Jallavik.Cms.Search.SearchECommerceProperty.SalePrice.ToString() + "<" + metaVal + " ";
                                    }
                                    else
                                    {
                                        cacheKey = cacheKey + " AND ( " + Jallavik.Cms.Search.SearchECommerceProperty.SalePrice.ToString() + "<" + metaVal + " ) ";
                                    }
                                    break;
                                }
                            case ("@productpriceabove"):
                                {
                                    if (long.TryParse(metaVal, out price))
                                    {
                                        if (CheckOperatorExists(ref metaVal) == false)
                                        {
                                            Expr = new Jallavik.Cms.Search.Expressions.GreaterThanExpression(Jallavik.Cms.Search.SearchECommerceProperty.SalePrice, price);
                                        }
                                        else
                                        {
                                            Expr = new Jallavik.Cms.Search.Expressions.EqualsExpression(Jallavik.Cms.Search.SearchECommerceProperty.SalePrice, price);
                                        }
                                        andedExpr = ((andedExpr == null) ? Expr : (andedExpr & Expr));
                                    }
                                    if (cacheKey == "")
                                    {
                                        cacheKey = Jallavik.Cms.Search.SearchECommerceProperty.SalePrice.ToString() + ">" + metaVal + " ";
                                    }
                                    else
                                    {
                                        cacheKey = cacheKey + " AND ( " + Jallavik.Cms.Search.SearchECommerceProperty.SalePrice.ToString() + ">" + metaVal + " ) ";
                                    }
                                    break;
                                }
                            case ("@productsku"):
                                {
                                    Expr = new Jallavik.Cms.Search.Expressions.EqualsExpression(Jallavik.Cms.Search.SearchECommerceProperty.SkuNumber, metaVal);
                                    tmpExpr = andedExpr == null ? Expr : (andedExpr & Expr);
                                    andedExpr = tmpExpr;
                                    if (cacheKey == "")
                                    {
                                        cacheKey = Jallavik.Cms.Search.SearchECommerceProperty.SkuNumber.ToString() + ":" + metaVal + " ";
                                    }
                                    else
                                    {
                                        cacheKey = cacheKey + " AND ( " + Jallavik.Cms.Search.SearchECommerceProperty.SkuNumber.ToString() + ":" + metaVal + " ) ";
                                    }
                                    break;
                                }
                        }
                    }
                }
            }
            advancedUIQueries = andedExpr;
        }

        private bool CheckOperatorExists(ref string propVal)
        {
            int tmpInt = 0;
            bool isNotRangeQuery = false;            
            for (int i = 0; i < Query.operators.Length; i++)
            {
                int propValFound = propVal.IndexOf(Query.operators[i]);

                if (propValFound >= 0)
                {

                    propVal = propVal.Replace("\"", "");
                    string tmpPropVal = propVal.Substring(propValFound + Query.operators[i].Length);
                    if (tmpPropVal.IndexOf("K", 0, System.StringComparison.InvariantCultureIgnoreCase) >= 0)
                    {
                        tmpPropVal = tmpPropVal.Replace("K", "");
                        tmpPropVal = tmpPropVal.Replace("k", "");
                        if (int.TryParse(tmpPropVal, out tmpInt))
                        {
                            tmpInt = tmpInt * 1024;
                            tmpPropVal = tmpInt.ToString();
                        }
                    }
                    isNotRangeQuery = true;
                    propVal = propVal.Substring(0, propValFound + Query.operators[i].Length) + " " + tmpPropVal;
                    return true;
                }
            }
            if (!isNotRangeQuery)
            {
                propVal = propVal.Replace("\"", "");
                if (propVal.IndexOf("K", 0, System.StringComparison.InvariantCultureIgnoreCase) >= 0)
                {
                    string tmpPropVal = propVal.Replace("K", "");
                    tmpPropVal = tmpPropVal.Replace("k", "");
                    if (int.TryParse(tmpPropVal, out tmpInt))
                    {
                        tmpInt = tmpInt * 1024;
                        propVal = tmpInt.ToString();
                    }
                }
            }
            return false;
        }

        #endregion

        private int DoSearch(int currentPage, string searchText, string searchFor)
        {
            try
            {
                if (string.IsNullOrEmpty(_searchText))
                {
                    _searchText = searchText;
                }
                else
                {
                    searchText = _searchText;
                }
                NameValueCollection _postbackData = new NameValueCollection();
                _postbackData = HttpContext.Current.Request.Form;
                this._searchText = searchText;

                if (_searchText.Length > 0 || advancedUIQueries != null)
                {
                    string _cacheKey = searchText;

                    if (null != Jallavik.Cms.Context.Cache[_cacheKey])
                    {
                        this._resultCount = (int)Jallavik.Cms.Context.Cache[_cacheKey];
                    }

                    long _userId = 0; // anonymous, if there is no id cookie found
                    if (HttpContext.Current.Request.Cookies.Get("ecm") != null)
                    {
                        _userId = long.Parse(HttpContext.Current.Request.Cookies.Get("ecm")["user_id"]);
                    }

                    System.DateTime _startTime = System.DateTime.UtcNow;

                    Jallavik.Cms.WebSearch.SearchData.ProviderSearchData _searchData = new Jallavik.Cms.WebSearch.SearchData.ProviderSearchData();
                    _searchData.CurrentPage = currentPage;
                    _searchData.FolderId = this.CatalogId;
                    _searchData.LanguageId = this.LanguageID;
                    _searchData.SearchText = searchText;
                    _searchData.UserId = _userId;
                    _searchData.Recursive = this.Recursive;


                    if (this.CustomOrderBy == "")
                    {
                        _searchData.OrderBy = this.OrderBy;
                    }
                    else
                    {
                        _searchData.CustomOrderBy = this.CustomOrderBy;
                    }
                    _searchData.IsInWorkarea = this.IsInWorkArea;
                    if (this.OrderDirection == WebSearchOrderByDirection.Ascending.ToString())
                    {
                        _searchData.OrderDirection = "ASC";
                    }
                    else
                    {
                        _searchData.OrderDirection = "DESC";
                    }
                    _searchData.PageSize = this.ResultsPageSize;

                    if (Jallavik.Cms.WebSearch.Manager.Provider.PageSize != this.ResultsPageSize)
                    {
                        _searchData.PageSize = this.ResultsPageSize;
                    }


                    _searchData.SearchFor = SearchDocumentType.products;
                    if (ShowCategories && ShowSearchBoxAlways)
                    {
                        _searchData.Category = _searchCategories;
                        this.TaxCategories = Jallavik.Cms.WebSearch.Manager.Provider.SearchForCategories(_searchData, System.Web.HttpContext.Current);
                        _categoryXml = Jallavik.Cms.WebSearch.Utils.GetTaxonomyTreeXml(this.TaxCategories, _searchCategories);
                        _categoryXml = MakeTreeViewMarkUp(_categoryXml, _taxonomySrchHandler, false);
                    }
                    _searchData.IncludeSuggestedResults = false;
                    m_suggestedResultTable = null;
                    _searchData.SearchSynonyms = false;
                    _searchData.EnablePaging = true;
                    _searchData.GroupBy = "";
                    _searchData.SearchText = searchText;

                    if (TaxonomyOperator == Jallavik.Cms.WebSearch.SearchData.TaxCategoryOperator.and)
                    {
                        _searchData.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.and;
                    }
                    else
                    {
                        _searchData.TaxOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator.or;
                    }

                    if (this.OrderDirection == WebSearchOrderByDirection.Ascending.ToString())
                    {
                        _searchData.OrderDirection = "ASC";
                    }
                    else
                    {
                        _searchData.OrderDirection = "DESC";
                    }

                    if (this.CustomOrderBy == "")
                    {
                        _searchData.OrderBy = this.OrderBy;
                    }
                    else
                    {
                        _searchData.CustomOrderBy = this.CustomOrderBy;
                    }

                    _searchData.SearchObjectType = SearchForType.ECom;

                    Search.Compatibility.SearchConverter _c = new Search.Compatibility.SearchConverter();
                    Search.KeywordSearchCriteria _criteria = _c.Convert(_searchData, advancedUIQueries);
                    Jallavik.Cms.Search.SearchResponseData _sr = ObjectFactory.GetSearchManager().Search(_criteria);

                    this._table = _c.ConvertDataTable(_sr, SearchForType.ECom);
                    m_suggestedResultTable = _c.ConvertSuggestResultsDataTable(_sr.SuggestedResults);
                    _resultCount = (int)_sr.PagingInfo.TotalRecords;
                    TimeTaken = System.DateTime.UtcNow.Subtract(_startTime).TotalSeconds;

                    if (null == Jallavik.Cms.Context.Cache[_cacheKey])
                    {
                        Jallavik.Cms.Context.Cache.Add(_cacheKey, this._resultCount, new TimeSpan(0, 5, 0));
                    }
                }
            }
            catch (Exception _ex)
            {
                this._Error = _ex.ToString();
            }
            return this._resultCount;
        }

        #region Methods

        /// <summary>
		/// Encodes a javascript string to be parsed by the client to ensure no error will be thrown.
		/// </summary>
		/// <param name="str">string to be encoded</param>
		/// <returns>encoded string</returns>
		private string EncodeJavascriptString(string str)
        {
            return str.Replace("\\", "\\\\");
        }
        
        protected void BuildSearchResultUI()
        {
            string hitTemplate;
            new ContentAPI();
            this._DisplayText = new StringBuilder();
            System.Globalization.NumberFormatInfo curNumInfo = new System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.LCID).NumberFormat;
            curNumInfo.NumberDecimalDigits = 2;

            CreateXml();
            hitTemplate = string.Empty;
            ProcessXml(out hitTemplate);
            this._DisplayText.Append(hitTemplate);
        }

        public virtual string SearchDisplayUI(bool supressPostRedirect)
        {
            StringBuilder divStr = new StringBuilder(100);

            divStr.Append(GetHiddenInputFields(this.CatalogId.ToString(), this.LanguageID));

            if (ShowSearchBoxAlways)
            {
                string ajaxActionString = string.Empty;
                ajaxActionString += System.Environment.NewLine;
                ajaxActionString += "<div class=\"jallavikProductSearch\">";
                ajaxActionString += System.Environment.NewLine;
                ajaxActionString += BuildJavascriptResourceStrings();
                ajaxActionString += System.Environment.NewLine;
                ajaxActionString += "<ul class=\"searchNavigation\">";
                ajaxActionString += System.Environment.NewLine;
                ajaxActionString += "<li><a id=\"basicTermsAnchor\" class=\"selected\" href=\"#\" onclick=\"EkProductSearch.doBasic('normal');return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl basic search") + "</a></li>";
                ajaxActionString += System.Environment.NewLine;
                if (EnableAdvancedLink)
                {
                    ajaxActionString += "<li><a id=\"advancedTermsAnchor\" href=\"#\" onclick=\"EkProductSearch.doAdvanced('advanced');return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl advanced search") + "</a></li>";
                }
                ajaxActionString += "</ul>";
                ajaxActionString += "<div class=\"searchWrapper\">";
                ajaxActionString += System.Environment.NewLine;
                divStr.Append(ajaxActionString.ToString());
                divStr.Append("<div id=\"basicTerms\">");
                divStr.Append(System.Environment.NewLine);
                divStr.Append(GetSearchBox(this.CatalogId.ToString(), this.LanguageID));
                divStr.Append(System.Environment.NewLine);
                divStr.Append("</div>");
                divStr.Append(System.Environment.NewLine);
                divStr.Append("<div id=\"advancedTerms\" style=\"display:none\">");
                divStr.Append(System.Environment.NewLine);
                divStr.Append(GetAdvancedSearch());
                divStr.Append(System.Environment.NewLine);
                divStr.Append("</div>");
                if (ResultTagId == "__ecmsearchresult")
                {
                    divStr.Append("<div id=\"__ecmsearchresult\" class=\"searchResults\"> </div>");
                }
                divStr.Append(System.Environment.NewLine);
                divStr.Append("</div>");
                divStr.Append(System.Environment.NewLine);
                divStr.Append("</div>");
            }
            else if (!ShowSearchBoxAlways)
            {
                divStr.Append("<div class=\"jallavikProductSearch\">");
                divStr.Append("<div class=\"searchWrapper\">");

                if (ResultTagId == "__ecmsearchresult")
                {
                    divStr.Append("<div id=\"__ecmsearchresult\" class=\"searchResults\"> </div>");
                }
                divStr.Append("</div>");
                divStr.Append("</div>");
            }
            return divStr.ToString();
        }

        #endregion


        #region Fill
        /// <summary>
        /// Fills the control with the data and structure appropriate for the control's functioning mode
        /// </summary>
        public override void Fill()
        {
            _FillCount++;
            if (Dirty)
            {
                CheckForNullPage();
                ReadAll();
                BuildOutput();
            }
            SetClean();
        }

        /// <summary>
        /// Appends any wrapping text to the html output string 
        /// </summary>
        /// <param name="Html">html output which needs to be wrapped</param>
        /// <returns>the wrapping html as a string</returns>
        public override string Wrap(string Html)
        {
            return Html;
        }


        #endregion
        #region Render
        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (!Locked && !this.Hide)
            {
                string opStr = string.Empty;
                if (!this.DesignMode)
                {
                    opStr = SearchDisplayUI(false);
                }
                writer.Write(opStr.Replace("__ecmcurrentpage", "control=" + ResultTagId + "&amp;__ecmcurrentpage").Replace("EkProductSearch.validateKey(event)", "EkProductSearch.validateKey(event,'" + ResultTagId + "')"));
            }

            base.RenderContents(writer);
        }
        #endregion

        protected override void OnInit(EventArgs e)
        {
            DoInitFill = false;
            try
            {
                if (this.RunTime && !this.Locked)
                {
                    this.AddCssLink(this.Stylesheet, Jallavik.Cms.API.Css.ManagedStyleSheet.ProductSearchCss);
                    
                    if (ShowCategories)
                    {
                        RegisterStylesheet(Jallavik.Cms.API.Css.ManagedStyleSheet.Tree);
                    }

                    this.AddJavascript();
                    this.RegisterJQueryScript();
                    
                }
            }
            catch (Exception ex)
            {
                this.LogError(ex);
            }
            base.OnInit(e);
        }

        

        protected override void Render(HtmlTextWriter writer)
        {
            if (!Locked)
            {
                string eventReference = this.Page.ClientScript.GetCallbackEventReference(this, "args", "EkProductSearchResult.displayResult", "context", "EkProductSearchResult.displayError", false);
                writer.Write("<script type=\"text/javascript\"><!--//--><![CDATA[//><!--" + System.Environment.NewLine +
                    "function __LoadSearchResult(args,context){ShowLoadingMessageLocalized(\"" + GetMessage("generic loading") + "\",\"" + this.ResultTagId.ToString().Trim() + "\"); args=context+\"&\"+args;" + eventReference + "}" + System.Environment.NewLine +
                    "//--><!]]></script>");
                writer.Write("<script type=\"text/javascript\"><!--//--><![CDATA[//><!--" + System.Environment.NewLine +
                     "EkProductSearch.imagepath = \"" + _appPath + "images/application\";" + System.Environment.NewLine +
                    "//--><!]]></script>");

            }

            base.Render(writer);
        }
        #region xml div
        protected override void CreateXml()
        {
            try
            {
                // get number formatting for server and current culture
                NumberFormatInfo curNumInfo = new System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.LCID).NumberFormat;
                curNumInfo.NumberDecimalDigits = 2;
                bool buyable = false;
                int currencyId = Connection.api.RequestInformationRef.CommerceSettings.CurrencyId;
                int defaultCurrencyId = Connection.api.RequestInformationRef.CommerceSettings.DefaultCurrencyId;
                string currencyCharacterCustom = this.CurrencyCulture;

                StringBuilder xml = new StringBuilder();
                xml.Append("<root>");
                xml.Append(this.CreateCommonXml("normal"));
                xml.Append("<timeTaken>" + this.TimeTaken.ToString("N", curNumInfo) + "</timeTaken>");
                xml.Append("<beginPageCount>" + StartCount.ToString() + "</beginPageCount>");
                xml.Append("<endPageCount>" + EndCount.ToString() + "</endPageCount>");
                xml.Append("<totalCount>" + this._resultCount.ToString() + "</totalCount>");
                xml.Append("<searchText>" + EnhancedNormalizeXml(SearchText) + "</searchText>");
                xml.Append("<linkTarget>" + Enum.GetName(typeof(ItemLinkTargets), this._itemLinkTarget) + "</linkTarget>");
                xml.Append("<linkTargetCode>" + this._itemLinkTarget.GetHashCode().ToString() + "</linkTargetCode>");
                xml.Append("<searchResults>");

                if (this._table != null)
                {
                    // get any extra data that may be needed in one call, before looping through the entities         
                    PreFetchDatabaseValues();

                    for (int i = 0; i < this._table.Rows.Count; ++i)
                    {
                        xml.Append("<searchResult>");
                        xml.Append("<evenRow>" + GetBoolString((i % 2) == 0) + "</evenRow>");
                        xml.Append("<contentID>" + GetColumnValue(i, "ContentID64", "0") + "</contentID>");
                        xml.Append("<contentLanguage>" + GetColumnValue(i, "ContentLanguage", System.Convert.ToString(LanguageID)) + "</contentLanguage>");
                        xml.Append("<catalogId>" + GetColumnValue(i, "FolderID64", "0") + "</catalogId>");
                        xml.Append("<contentType>" + GetColumnValue(i, "ContentType", System.Convert.ToString(Jallavik.Cms.Common.EkEnumeration.CMSContentType.CatalogEntry)) + "</contentType>");
                        string description = EnhancedNormalizeXml(FullyDecodeAndRemoveTags(GetColumnValue(i, "EDescription", "")));
                        if (null != description && description.Length > 0 && (description.Trim().ToLower()).StartsWith("summary"))
                            description = description.Trim().Remove(0,7);

                        xml.Append("<description>" + description + "</description>");
                        xml.Append("<title>" + EnhancedNormalizeXml(GetColumnValue(i, "DocTitle", "")) + "</title>");
                        xml.Append("<quickLink>" + EnhancedNormalizeXml(GetColumnValue(i, "QuickLink", "")) + "</quickLink>");
                        xml.Append("<path>" + EnhancedNormalizeXml(GetColumnValue(i, "Path", "")) + "</path>");
                        xml.Append("<taxCategory>" + EnhancedNormalizeXml(GetColumnValue(i, "TaxCategory", "0")) + "</taxCategory>");
                        xml.Append("<productType>" + EnhancedNormalizeXml(GetColumnValue(i, "EProductType", "0")) + "</productType>");

                        try
                        {
                            if ((EkEnumeration.CatalogEntryType)Enum.Parse(typeof(EkEnumeration.CatalogEntryType), GetColumnValue(i, "EProductType", "0"), true) == EkEnumeration.CatalogEntryType.Subscription)
                            {
                                xml.Append(AddSubscriptionDetails(i));
                            }
                        }
                        catch { }

                        xml.Append("<skuNumber>" + EnhancedNormalizeXml(GetColumnValue(i, "ESkuNumber", "0")) + "</skuNumber>");

                        // workout whether stock status should be should be enabled for this item
                        buyable = bool.Parse(GetColumnValue(i, "EBuyable", "False")) && int.Parse(GetColumnValue(i, "EProductType", "0")) == 0
                            || ((int)EkEnumeration.CatalogEntryType.NetGiftCard == int.Parse(GetColumnValue(i, "EProductType", "0")) || (int)EkEnumeration.CatalogEntryType.Bundle == int.Parse(GetColumnValue(i, "EProductType", "0")) ||
                                 (int)EkEnumeration.CatalogEntryType.Subscription == int.Parse(GetColumnValue(i, "EProductType", "0")));


                        xml.Append("<canAddToCart>" + System.Convert.ToString(buyable).ToLower() + "</canAddToCart>");
                        xml.Append("<height>" + EnhancedNormalizeXml(GetColumnValue(i, "EHeight", "0")) + "</height>");
                        xml.Append("<width>" + EnhancedNormalizeXml(GetColumnValue(i, "EWidth", "0")) + "</width>");
                        xml.Append("<length>" + EnhancedNormalizeXml(GetColumnValue(i, "ELength", "0")) + "</length>");
                        xml.Append("<weight>" + EnhancedNormalizeXml(GetColumnValue(i, "EWeight", "0")) + "</weight>");
                        xml.Append("<purchased>" + EnhancedNormalizeXml(GetColumnValue(i, "EPurchased", "0")) + "</purchased>");
                        xml.Append("<image>" + EnhancedNormalizeXml(GetColumnValue(i, "EImage", "")) + "</image>");
                        xml.Append("<currencyId>" + EnhancedNormalizeXml(GetColumnValue(i, "ECurrencyId", "0")) + "</currencyId>");

                        // workout the price/currency to display
                        decimal listPrice = 0.0m;
                        decimal salePrice = 0.0m;
                        if (!decimal.TryParse(GetColumnValue(i, "EListPrice", "0"), out listPrice))
                        {
                            listPrice = 0.0m;
                        }
                        if (!decimal.TryParse(GetColumnValue(i, "ESalePrice", "0"), out salePrice))
                        {
                            salePrice = 0.0m;
                        }
                        int itemCurrencyId = 0;
                        if (!int.TryParse(GetColumnValue(i, "ECurrencyId", "0"), out itemCurrencyId) || itemCurrencyId == 0)
                        {
                            itemCurrencyId = defaultCurrencyId;
                        }

                        // need to convert the price?
                        if (itemCurrencyId != 0 && currencyId != 0 && itemCurrencyId != currencyId)
                        {
                            ExchangeRateApi api = new ExchangeRateApi();
                            listPrice = api.ConvertPrice(listPrice, currencyId);
                            salePrice = api.ConvertPrice(salePrice, currencyId);
                        }
                        xml.Append("<listPrice>" + EnhancedNormalizeXml(ECommerceControl.FormatCurrency(listPrice, currencyCharacterCustom)) + "</listPrice>");
                        xml.Append("<salePrice>" + EnhancedNormalizeXml(ECommerceControl.FormatCurrency(salePrice, currencyCharacterCustom)) + "</salePrice>");
                        xml.Append("</searchResult>");
                    }
                }

                xml.Append("</searchResults>");
                xml.Append(LoadCustomXml());
                xml.Append("</root>");
                this._Doc.LoadXml(xml.ToString());
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
        }

        /// <summary>
        /// Performs any data fetching/caching etc. required before looping through search results.
        /// </summary>
        protected void PreFetchDatabaseValues()
        {
            try
            {
                long id = 0;
                // get the ids of all the entities involved
                for (int i = 0; i < this._table.Rows.Count; ++i)
                {
                    if (long.TryParse(GetColumnValue(i, "ContentID64", "0"), out id) && id > 0)
                    {
                        try
                        {
                            if ((EkEnumeration.CatalogEntryType)Enum.Parse(typeof(EkEnumeration.CatalogEntryType), GetColumnValue(i, "EProductType", "0"), true) == EkEnumeration.CatalogEntryType.Subscription)
                            {
                                this.CatalogEntryIds.Add(id);
                            }
                        }
                        catch { }
                    }

                }
                // did we find any entity ids?
                if (id == 0)
                {
                    return;
                }

                // Get all the subscription info we need and store it
                this.RecurrenceInfo = Connection.GetEntryRecurrenceData(this.CatalogEntryIds);
            }
            catch (Exception phsEx)
            {
                this.LogError(phsEx);
            }
        }

        /// <summary>
        /// Adds the Xml for recurrence info for given data table row - if this is a subscription
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <returns>The Xml for recurrence info, or String.Empty if there was no info.</returns>
        protected string AddSubscriptionDetails(int rowIndex)
        {
            string xml = string.Empty;
            StringBuilder builder = null;
            try
            {
                string itemId = GetColumnValue(rowIndex, "ContentID64", "0");
                long ceId = 0;
                string itemCurrency = EnhancedNormalizeXml(GetColumnValue(rowIndex, "ECurrencyId", "0"));
                long currencyId = 0;
                if (long.TryParse(itemId, out ceId) && ceId > 0 &&
                    long.TryParse(itemCurrency, out currencyId) && currencyId > 0 &&
                    this.RecurrenceInfo != null && this.RecurrenceInfo.ContainsKey(ceId) && this.RecurrenceInfo[ceId].ContainsKey(currencyId))
                {
                    RecurrenceData recurrenceData = this.RecurrenceInfo[ceId][currencyId];
                    if (null != recurrenceData)
                    {
                        builder = new StringBuilder();
                        builder.Append("<recurrence>");
                        builder.Append("<recurrenceInfo>");
                        if (recurrenceData.RecurrenceType != Jallavik.Cms.Common.RecurrenceType.None)
                        {
                            string type = string.Empty;
                            string key = string.Empty;
                            switch (recurrenceData.RecurrenceType)
                            {
                                case RecurrenceType.Daily:
                                    key = Connection.api.EkMsgRef.GetMessage("lbl per day for x days");
                                    if (key.EndsWith(" -HC"))
                                        key = "per day, for {0} day(s)";
                                    type = string.Format(key, recurrenceData.Intervals.ToString());
                                    break;
                                case RecurrenceType.Weekly:
                                    key = Connection.api.EkMsgRef.GetMessage("lbl per week for x weeks");
                                    if (key.EndsWith(" -HC"))
                                        key = "per week, for {0} week(s)";
                                    type = string.Format(key, recurrenceData.Intervals.ToString());
                                    break;
                                case RecurrenceType.MonthlyByDay:
                                    key = Connection.api.EkMsgRef.GetMessage("lbl per month for x months");
                                    if (key.EndsWith(" -HC"))
                                        key = "per month, for {0} month(s)";
                                    type = string.Format(key, recurrenceData.Intervals.ToString());
                                    break;
                                case RecurrenceType.MonthlyByDate:
                                    key = Connection.api.EkMsgRef.GetMessage("lbl per month for x months");
                                    if (key.EndsWith(" -HC"))
                                        key = "per month, for {0} month(s)";
                                    type = string.Format(key, recurrenceData.Intervals.ToString());
                                    break;
                                case RecurrenceType.Yearly:
                                    key = Connection.api.EkMsgRef.GetMessage("lbl per year for x years");
                                    if (key.EndsWith(" -HC"))
                                        key = "per year, for {0} year(s)";
                                    type = string.Format(key, recurrenceData.Intervals.ToString());
                                    break;
                            }
                            builder.Append(type);
                        }
                        builder.Append("</recurrenceInfo>");
                        builder.Append("<intervals>" + recurrenceData.Intervals.ToString() + "</intervals>");
                        builder.Append("<recurrenceType>" + recurrenceData.RecurrenceType.GetHashCode().ToString() + "</recurrenceType>");
                        builder.Append("<recurrenceTypeName>" + Enum.GetName(typeof(RecurrenceType), recurrenceData.RecurrenceType) + "</recurrenceTypeName>");
                        builder.Append("</recurrence>");
                        xml = builder.ToString();
                    }
                }
            }
            catch (Exception)
            {
                xml = string.Empty;
            }
            finally
            {
                builder = null;
            }

            return xml;
        }

        protected string CreateCommonXml(string mode)
        {
            string result = string.Empty;
            StringBuilder xml = new StringBuilder();
            xml.Append("<dataMode>" + mode + "</dataMode>" +
                        "<controlId>" + this.ClientID + "</controlId>" +
                        "<appPath>" + this.AppPath() + "</appPath>" +
                        "<appImagePath>" + this.AppImgPath() + "</appImagePath>" +
                        "<loadingImage>" + this.LoadingImage + "</loadingImage>" +
                        "<templateCart>" + this.TemplateCart + "</templateCart>" +
                        "<templateProduct>" + this.TemplateProduct + "</templateProduct>" +
                        "<dynamicProductParameter>" + this.DynamicProductParameter + "</dynamicProductParameter>" +
                        "<isLoggedIn>" + GetBoolString(this.IsLoggedIn()) + "</isLoggedIn>" +
                        "<isCallback>" + GetBoolString(this.Page.IsCallback) + "</isCallback>" +
                        "<currencyCharacter>" + this.CurrencyCulture + "</currencyCharacter>" +
                        "<sitePath>" + Connection.api.SitePath + "</sitePath>" +
                        "<error>" + GetBoolString(this.IsErrorState()) + "</error>" +
                        "<errorMessage>" + this._errorMessage + "</errorMessage>");
            xml.Append(this.CreateXmlForResourceStrings());
            result = xml.ToString();
            return result;
        }

        protected string CreateXmlForResourceStrings()
        {
            string xml = string.Empty;
            StringBuilder builder = null;
            NumberFormatInfo format;
            try
            {
                format = new System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.LCID).NumberFormat;
                format.NumberDecimalDigits = 2;
                builder = new StringBuilder();
                builder.Append("<resourceStrings>");
                builder.Append("<internalError>" + GetMessage("lbl an internal error occurred") + "</internalError>");
                builder.Append("<results>" + GetMessage("generic results") + "</results>");
                builder.Append("<noResults>" + GetMessage("generic no results found") + "</noResults>");
                builder.Append("<suggestionsLabel>" + GetMessage("lbl suggestions") + "</suggestionsLabel>");
                builder.Append("<ensureWordsSpelledCorrectly>" + GetMessage("msg words spelled correctly") + "</ensureWordsSpelledCorrectly>");
                builder.Append("<tryDifferentKeywords>" + GetMessage("msg diff keywords") + "</tryDifferentKeywords>");
                builder.Append("<tryGeneralKeywords>" + GetMessage("msg general keywords") + "</tryGeneralKeywords>");
                builder.Append("<addToCart>" + GetMessage("lbl add to cart") + "</addToCart>");
                builder.Append("<msgSearchResultCountAndTime>" + string.Format(GetMessage("msg product search result count and time"), new object[4] { StartCount.ToString(), EndCount.ToString(), this._resultCount.ToString(), TimeTaken.ToString("N", format) }) + "</msgSearchResultCountAndTime>");
                builder.Append("<searchDidNotMatchAnyProducts>" + GetMessage("msg search did not match any products") + "</searchDidNotMatchAnyProducts>");
                builder.Append("<skuLabel>" + GetMessage("lbl sku label") + "</skuLabel>");
                builder.Append("<productIdLabel>" + GetMessage("lbl product label") + "</productIdLabel>");
                builder.Append("<catalogNumber>" + GetMessage("lbl catalog number label") + "</catalogNumber>");
                builder.Append("<listPriceLabel>" + GetMessage("lbl list price label") + "</listPriceLabel>");
                builder.Append("<salePriceLabel>" + GetMessage("lbl sale price label") + "</salePriceLabel>");
                builder.Append("</resourceStrings>");
                xml = builder.ToString();
            }
            catch
            {
            }
            finally
            {
                builder = null;
                format = null;
            }

            return xml;
        }

        protected string BuildJavascriptResourceStrings()
        {
            string result = string.Empty;
            try
            {

                StringBuilder builder = new StringBuilder();
                builder.Append("<input type=\"hidden\" class=\"javascriptResourceString\" id=\"JallavikProductSearch_remove\" value=\"" + GetMessage("lbl remove") + "\" />");
                builder.Append("<input type=\"hidden\" class=\"javascriptResourceString\" id=\"JallavikProductSearch_priceBelow\" value=\"" + GetMessage("lbl price below") + "\" />");
                builder.Append("<input type=\"hidden\" class=\"javascriptResourceString\" id=\"JallavikProductSearch_priceAbove\" value=\"" + GetMessage("lbl price above") + "\" />");
                builder.Append("<input type=\"hidden\" class=\"javascriptResourceString\" id=\"JallavikProductSearch_productSku\" value=\"" + GetMessage("lbl product sku") + "\" />");
                builder.Append("<input type=\"hidden\" class=\"javascriptResourceString\" id=\"JallavikProductSearch_loadingElipsis\" value=\"" + GetMessage("generic loading") + "\" />");

                result = builder.ToString();
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Check for error state: if we have a message and a true error state then we have an error to display.
        /// </summary>
        /// <returns>True, if we are in an error state.</returns>
        protected bool IsErrorState()
        {
            return this._errorMessage.Length > 0;
        }
        #endregion

        #region Properties

        #region generic standard jallavik

        /// <summary>
        /// Gets or sets the XSLT to use.
        /// </summary>
        /// <value>The name of the display XSLT.</value>
        /// <remarks>
        /// Specify an external XSLT file to transform search results instead of using the default server-control XSLT. 
        /// Postback is handled internally even if you specify one.
        /// </remarks>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        Description("Specify an external XSLT file to render the control. By default, the control uses ProductSearch.xsl."),
        DefaultValue("EcommerceProductSearch"),
        TypeConverter(typeof(XsltProductSearchTypeConverter)),
        Personalizable, WebBrowsable
        ]
        public override string DisplayXslt
        {
            get { return this.m_displayXSLT; }
            set
            {
                if (this.m_displayXSLT != value)
                {
                    this.m_displayXSLT = value;
                    if ("productsearch.xsl" == this.m_displayXSLT.ToLower().Trim())
                    {
                        this.m_displayXSLT = CommerceXslPath() + this.m_displayXSLT;
                    }
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The custom XML of the catalog item (product).
        /// </summary>
        [
        Bindable(true),
        Browsable(false),
        Description("This property is not supported by WebSearch. To retrieve the XML structure, use the DisplayXslt property in the WebSearch server control to get search results formatted using an XSLT. You need to either specify an XSLT name or use the default XSLTs (ecmNavigation, ecmTeaser) provided with the server control.")
        ]
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                if (this.DesignTime)
                {
                    this._Doc = null;
                }
                return this._Doc;
            }
            set
            {
                SetDirty();
                this._Doc = value;
            }
        }

        #endregion

        #region WebSearch properties

        /// <summary>
        /// The maximum size of the teaser (description) excerpt to return (in bytes).
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(256),
        Description("An optional search-result formatting parameter that limits the length of any returned content items' teaser/summary (or not truncate if set to zero).")
        ]
        public int MaxTeaserLength
        {
            get
            {
                return this._nMaxTeaserLength;
            }
            set
            {
                this._nMaxTeaserLength = value;
            }
        }
        /// <summary>
        /// The number of records returned at one time. PageSize is cached and if a subsequent search returns only one page the page size cache is reset.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(10),
        Description("An optional page size setting, defaults to web.config search provider page size."),
        Personalizable, WebBrowsable
        ]
        public int ResultsPageSize
        {
            get
            {
                return this._pageSize;
            }
            set
            {
                this._pageSize = value;
            }
        }

        /// <summary>
        /// Sets or returns the maximum number of characters the search text box accepts. If this value is less than 50 then
        /// the TextBoxSize should be set to the same number.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(50),
        Description("The maximum number of characters the Search text box accepts. If you enter a value less than 50, set the TextBoxSize property to the same number.")
        ]
        public int MaxCharacters
        {
            get
            {
                return _maxCharacters;
            }
            set
            {
                if (value != _maxCharacters)
                {
                    this.SetDirty();
                    _maxCharacters = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Returns the size on the search textbox for user input. This is based on the number of characters.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("The size of the Search text box for user input. The width is based on the number of characters.")
        ]
        public int TextBoxSize
        {
            get
            {
                return this._textBoxSize;
            }
            set
            {
                if (value != this._textBoxSize)
                {
                    this.SetDirty();
                    this._textBoxSize = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the image source for the search button - a path to an image location.
        /// </summary>

        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("If you want to display an image on the Submit button, enter the server path to it.")
        ]
        public string ButtonImgSrc
        {
            get
            {
                return this._buttonImgSrc;
            }
            set
            {
                if (this._buttonImgSrc != value)
                {
                    this.SetDirty();
                    if (value.IndexOf("images/") < 0)
                    {
                        this._buttonImgSrc = this._appPath + "images/" + value;
                    }
                    else
                    {
                        this._buttonImgSrc = this._appPath + value;
                    }
                    if (this._buttonImgSrc == "images/")
                    {
                        this._buttonImgSrc = "";
                    }

                    this.DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Whether the Advanced tab is shown.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("Set to True to display an additional tab (Advanced) on the ProductSearch control.")
        ]
        public bool EnableAdvancedLink
        {
            get
            {
                return this._enableAdvancedLink;
            }
            set
            {
                this._enableAdvancedLink = value;
            }
        }

        /// <summary>
        /// Returns the number of search results.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue("0"),
        Description("The number of search results. This is a read-only property."),
        Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor))
        ]
        public int ResultCount
        {
            get
            {
                return this._resultCount;
            }
        }

        /// <summary>
        /// Specifies whether or not to search subfolders under the catalog you specified in CatalogID.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("Set to True to search sub-folders of the starting folder. The starting folder is identified in the CatalogID property.")
        ]
        public bool Recursive
        {
            get { return this._recursive; }
            set
            {
                this._recursive = value;
            }
        }

        /// <summary>
        /// Integer - the catalog ID. The product search control searches the folder specified for text from the request string. If 0, the control displays all folders based upon the catalog permissions of the visitors.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue("0"),
        Description("The catalog at which the search begins. The starting folder need not be the root folder. The Recursive property determines if the search examines this folder’s subfolders."),
        Editor(typeof(DefaultCatalogIDUITypeEditor), typeof(UITypeEditor)),
        Personalizable, WebBrowsable
        ]
        public long CatalogId
        {
            get
            {
                if (_catalogId == 0)
                {
                    return 0;
                }

                return this._catalogId;
            }
            set
            {
                if (this._catalogId != value)
                {
                    this._catalogId = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Bool - default is True. If set to False, the search box doesn't appear on Postback.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("If set to False, the search box does not appear on PostBack. The default is True.")
        ]
        public bool ShowSearchBoxAlways
        {
            get { return _showSearchBoxAlways; }
            set
            {
                if (value != _showSearchBoxAlways)
                {
                    this.SetDirty();
                    _showSearchBoxAlways = value;
                }
            }
        }

        /// <summary>
        /// Whether taxonomy categories are also searched.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("If this property is set to true, taxonomy categories will also be searched for the search text specified.")
        ]
        public bool ShowCategories
        {
            get { return _showTaxCategory; }
            set
            {
                if (value != _showTaxCategory)
                {
                    this.SetDirty();
                    _showTaxCategory = value;
                }
            }
        }
        /// <summary>
        /// Whether the custom summary is displayed in search results.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("If this property is set to true, custom summary is displayed in search results.")
        ]
        public bool ShowCustomSummary
        {
            get { return _showCustomSummary; }
            set
            {
                if (value != _showCustomSummary)
                {
                    this.SetDirty();
                    _showCustomSummary = value;
                }
            }
        }
        /// <summary>
        /// The text of the search button.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        Description("The text of the search button if no image is specified. The default value is set to \"res_srch_btn\"."),
        TypeConverter(typeof(LocalizablePropTypeConverter)),
        DefaultValue("res_srch_btn")
        ]
        public string ButtonText
        {
            get
            {
                return this._buttonText;
            }
            set
            {
                if (value != this._buttonText)
                {
                    this.SetDirty();
                    this._buttonText = value;
                    this.DesignTimeFill();
                }
            }
        }

        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        Description("The target attribute of the link."),
        DefaultValue(EkWebControl.ItemLinkTargets._self)
        ]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return this._itemLinkTarget;
            }
            set
            {
                this.SetDirty();
                this._itemLinkTarget = value;
                this.DesignTimeFill();
            }
        }
        /// <summary>
        /// The style sheet for the search results page.
        /// </summary>
        [
        Description("Specify the location of the style sheet for the search results page. Set the location relative to the site root folder."),
        Category("Jallavik"),
        Bindable(true),
        Browsable(true),
        TypeConverter(typeof(ProductSearchCssTypeConverter)),
        DefaultValue("Workarea/csslib/Commerce/ProductSearch.css")
        ]
        public string Stylesheet
        {
            get
            {
                return (this._stylesheet);
            }
            set
            {
                this._stylesheet = value;
            }
        }
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        Description("Taxonomy operator used in filtering search results by taxonomy category."),
        DefaultValue(0),
        Personalizable, WebBrowsable
        ]
        public Jallavik.Cms.WebSearch.SearchData.TaxCategoryOperator TaxonomyOperator
        {
            get
            {
                return _taxonomyOperator;
            }
            set
            {
                if (this._taxonomyOperator != value)
                {
                    this.SetDirty();
                    this._taxonomyOperator = value;
                    this.DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// The order of the results.
        /// </summary>
        [
        Browsable(true),
        Category("Jallavik"),
        Description("Specify the order of the results. Choices are: Rank, Title, User, DateCreated, DateModified"),
        Personalizable, WebBrowsable
        ]
        public WebSearchOrder OrderBy
        {
            get { return this._orderBy; }
            set
            {
                this._orderBy = value;
            }
        }
        /// <summary>
        /// A property name to sort search results by.
        /// </summary>
        [
        Category("Jallavik"),
        DefaultValue(""),
        Description("Provide a property’s Friendly Name defined in the Indexing Service to sort search results by that property. Results can be ascending or descending based on OrderDirection. If you enter an invalid property, no search results are returned.")
        ]
        public string CustomOrderBy
        {
            get
            {
                return (this._CustomOrderBy);
            }
            set
            {
                this._CustomOrderBy = value;
            }
        }
        /// <summary>
        /// The direction in which search results are sorted.
        /// </summary>
        [
        Browsable(true),
        Category("Jallavik"),
        TypeConverter(typeof(SortOrderTypeConverter)),
        Description("The direction in which search results are sorted. The default is Ascending. Choices are Ascending and Descending."),
        Personalizable, WebBrowsable
        ]
        public string OrderDirection
        {
            get
            {
                return this._orderDirection;
            }
            set
            {
                if (value != this._orderDirection)
                {
                    this.SetDirty();
                    this._orderDirection = value;
                }
            }
        }
        /// <summary>
        /// The id of the element that displays the search result.
        /// </summary>
        [
        Bindable(true),
        Browsable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("an optional parameter to specify the div control id to display the search result")
        ]
        public string ResultTagId
        {
            get
            {
                return this._resultTagId;
            }
            set
            {
                if (this._resultTagId != value)
                {
                    this.SetDirty();
                    this._resultTagId = value;
                    this.DesignTimeFill();
                }
            }
        }
        [Browsable(false)]
        public bool IsInWorkArea
        {
            get
            {
                return _isInWorkArea;
            }
            set
            {
                if (value != _isInWorkArea)
                {
                    this.SetDirty();
                    _isInWorkArea = value;
                    this.DesignTimeFill();
                }
            }
        }
        [Browsable(false)]
        public string[] TaxCategories
        {
            get
            {
                return _taxCategories;
            }
            set
            {
                _taxCategories = value;
            }
        }

        #endregion

        #region result properties
        /// <summary>
        /// Allows a developer to get results from the search control as XML.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Allows a developer to get results from the search control as XML."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public virtual string ResultXml
        {
            get
            {
                StringWriter tw = new System.IO.StringWriter();
                _table.WriteXml(tw);
                return (tw.ToString());
            }
        }

        /// <summary>
        /// Allows a developer to get results from the search control as a DataTable.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Allows a developer to get results from the search control as a DataTable."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public virtual DataTable ResultDataTable
        {
            get
            {
                return (_table);
            }
        }
        [Browsable(false)]
        public string SearchText
        {
            get { return this._searchText; }
            set
            {
                this._searchText = value;
            }
        }
        [Browsable(false)]
        public double TimeTaken
        {
            get { return this._timeTaken; }
            set
            {
                this._timeTaken = value;
            }
        }
        [Browsable(false)]
        public int StartCount
        {
            get { return this._startCount; }
            set
            {
                this._startCount = value;
            }
        }
        [Browsable(false)]
        public int EndCount
        {
            get { return this._endCount; }
            set
            {
                this._endCount = value;
            }
        }
        #endregion

        #region private

        /// <summary>
        /// Jallavik: ajax image
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description(" Image to show while Ajax is fetching data (defaults to \"ajax-loader_circle_lg.gif\")."),
        DefaultValue("ajax-loader_circle_lg.gif")
        ]
        public string LoadingImage
        {
            get
            {
                return _ajaxImage;
            }
            set
            {               
                _ajaxImage = value;
                if ("ajax-loader_circle_lg.gif" == _ajaxImage)
                {
                    _ajaxImage = AppImgPath() + _ajaxImage;
                }
                this.SetDirty();
            }
        }

        /// <summary>
        /// Gets the ajax to cart link.
        /// </summary>
        /// <value>The ajax to cart link.</value>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The URL for the page that contains a basket control (the URL is used when the customer clicks the 'Add to cart' button)."),
        DefaultValue("")
        ]
        public string TemplateCart
        {
            get
            {
                return this._templateCart;
            }
            set
            {
                if (value != null)
                {
                    this._templateCart = value;
                }
                else
                {
                    this._templateCart = string.Empty;
                }
                this.SetDirty();
            }
        }

        /// <summary>
        /// Gets the ajax to product link.
        /// </summary>
        /// <value>The ajax to product link.</value>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The URL for the page that contains a product control (the URL is used when the customer clicks the image or title link)."),
        DefaultValue("")
        ]
        public string TemplateProduct
        {
            get
            {
                return this._templateProduct;
            }
            set
            {
                if (value != null)
                {
                    this._templateProduct = value;
                }
                else
                {
                    this._templateProduct = string.Empty;
                }
                this.SetDirty();
            }
        }

        /// <summary>
        /// Gets the name of the dynamic product parameter.
        /// </summary>
        /// <value>The name of the dynamic product parameter.</value>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The QueryString parameter name which is used to pass the product ID to the product details page."),
        DefaultValue("id")
        ]
        public string DynamicProductParameter
        {
            get
            {
                return this._dynamicProductParameter;
            }
            set
            {
                this._dynamicProductParameter = value;
            }
        }

        #endregion

        #region possibly not needed

        [Browsable(false)]
        private ProductSearch.BasicSearchTypes BasicSearchType
        {
            get
            {
                return this.m_BasicSearchType;
            }
            set
            {
                this.m_BasicSearchType = value;
            }
        }

        /// <summary>
        /// Not used.
        /// </summary>
        [
        Browsable(false),
        EditorBrowsable(EditorBrowsableState.Never)
        ]
        public double CacheInterval
        {
            get { return 0.0; }
            set
            {
                // Do nothing so any sample code or implementations that set it won't break anything
            }
        }

        /// <summary>
        /// Gets the catalog entry ids.
        /// </summary>
        /// <value>The catalog entry ids.</value>
        private List<long> CatalogEntryIds
        {
            get
            {
                if (this._catalogEntryIds == null)
                {
                    this._catalogEntryIds = new List<long>();
                }
                return this._catalogEntryIds;
            }
        }

        /// <summary>
        /// Gets or sets the recurrence info.
        /// </summary>
        /// <value>The recurrence info.</value>
        private Dictionary<long, Dictionary<long, RecurrenceData>> RecurrenceInfo
        {
            get
            {
                return this._recurrenceInfo;
            }
            set
            {
                this._recurrenceInfo = value;
            }
        }
        #endregion

        #endregion 


        #region ICallbackEventHandler Members

        public string GetCallbackResult()
        {
            return _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            eventArgs = FireFilterAjax(eventArgs);
            _callbackresult = "";
            int numberOfPages = 1;
            _currentPage = 1;
            NameValueCollection qs = new System.Collections.Specialized.NameValueCollection();
            qs = System.Web.HttpUtility.ParseQueryString(eventArgs);
            _currentPage = System.Convert.ToInt32(qs["__ecmcurrentpage"]);
            long strtFolder = System.Convert.ToInt64(qs["ecmstartingfolder"]);
            string baseJavascript = "";
            string opStr = "";
            string keywords = "";
            string query = "";
            string Toexatclyquery = "";
            string Atleastonequery = "";
            string negationquery = "";
            if (strtFolder > 0)
            {
                this.CatalogId = strtFolder;
            }
            int numSearchResults = 0;

            if (qs["ecmsearchmode"] == "advanced")
            {
                if (qs["ecm_q"].Trim() != "")
                {
                    query = qs["ecm_q"].Trim();
                }
                if (qs["ecm_epq"].Trim() != "")
                {
                    Toexatclyquery = qs["ecm_epq"];
                }
                if (qs["ecm_oq"].Trim() != "")
                {
                    Atleastonequery = qs["ecm_oq"].Trim();
                }
                if (qs["ecm_eq"].Trim() != "")
                {
                    negationquery = qs["ecm_eq"].Trim();
                }
                Search.Compatibility.SearchConverter sc = new Search.Compatibility.SearchConverter();
                opStr = sc.GetAdvancedQuery(query, negationquery, Atleastonequery, Toexatclyquery);
                MakePropertyValSearch(qs, ref opStr);
                baseJavascript = "<script type=\"text/javascript\" defer=\"true\">if (document.getElementById('ecmBasicKeywords') != null) " +
                        "document.getElementById('ecmBasicKeywords').value='" + this.EncodeJavascriptString(opStr.Replace("'", "&#39;")) + "';";

            }
            else
            {
                if (qs["ecmsearchtext"] == "")
                {
                    opStr = qs["ecmBasicKeywords"].Trim();
                }
                else
                {
                    opStr = qs["ecmsearchtext"].Trim();
                }
                if (opStr.IndexOf("#filename", 0, System.StringComparison.InvariantCultureIgnoreCase) >= 0)
                {
                    opStr = Jallavik.Cms.WebSearch.Utils.FixFileName(opStr).Trim();
                }
                baseJavascript = "<script type=\"text/javascript\" defer=\"true\">";
            }
            baseJavascript = baseJavascript + "if (typeof(EkProductSearch)!='undefined') EkProductSearch.SetPostBackCookie('" + this.EncodeJavascriptString(opStr.Replace("'", "&#39;")) + "', '" + this._currentPage.ToString() + "'); ";

            if (this._currentPage == 1 && Jallavik.Cms.Context.Cache[opStr] == null)
            {
                Jallavik.Cms.Context.Cache.Remove(opStr);
            }
            int userPageSize = Jallavik.Cms.WebSearch.Manager.Provider.PageSize;
            if (this._pageSize != 10 && this._pageSize != userPageSize)
            {
                userPageSize = _pageSize;
            }
            ResultsPageSize = userPageSize;
            this.BasicSearchType = ProductSearch.BasicSearchTypes.Products;

            if (ShowCategories && ShowSearchBoxAlways && qs["ecmSelTaxCategory"] != null && qs["ecmSelTaxCategory"].Length > 0)
            {
                _searchCategories = qs["ecmSelTaxCategory"];
            }
            else
            {
                _searchCategories = "";
            }

            numSearchResults = DoSearch(_currentPage, opStr, "products");

            if (ShowCategories && ShowSearchBoxAlways)
            {
                baseJavascript += "if (typeof(EkProductSearch)!='undefined') EkProductSearch.loadTaxonomy('" + _categoryXml.Replace("'", "\\'") + "','control=" + this.ResultTagId + "&__ecmcurrentpage=1'); ";
            }
            baseJavascript += "</script>";
            if (numSearchResults > 0 && userPageSize > 0)
            {
                if (numSearchResults % userPageSize == 0)
                {
                    numberOfPages = numSearchResults / userPageSize;
                }
                else
                {
                    numberOfPages = (numSearchResults / userPageSize) + 1;
                }
            }

            if (this._currentPage == 0)
            {
                this._currentPage = 1;
            }
            StartCount = (((this._currentPage - 1) * userPageSize) + 1);

            if (numSearchResults > ((this._currentPage) * userPageSize))
            {
                EndCount = ((this._currentPage) * userPageSize);
            }
            else
            {
                EndCount = numSearchResults;
            }
            BuildSearchResultUI();

            if (numberOfPages > 1)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                System.Text.StringBuilder pageLinks = new System.Text.StringBuilder();
                int LendPage = 10;
                int LstrtPage = 1;

                #region paging

                if (numberOfPages < 10)
                {
                    LstrtPage = 1;
                    LendPage = numberOfPages;
                }
                else
                {
                    if (this._currentPage > 5)
                    {
                        LstrtPage = (this._currentPage - 5);
                        LendPage = (this._currentPage + 5);
                    }
                    else if (this._currentPage > 1)
                    {
                        LstrtPage = 1;
                        LendPage = LstrtPage + (10 - 1);
                    }

                    // If you over flow, correct the low end.
                    int LAdjustPages = 0;

                    if (LendPage > numberOfPages)
                    {
                        LAdjustPages = (LendPage - numberOfPages);
                        LendPage = numberOfPages;
                        LstrtPage = (LstrtPage - LAdjustPages);
                    }

                    // If you cause an under flow, correct the high end.
                    if (LstrtPage < 1)
                    {
                        LAdjustPages = (1 - LstrtPage);
                        LstrtPage = 1;
                        LendPage = (LendPage + LAdjustPages);

                        if (LendPage > numberOfPages)
                        {
                            LendPage = numberOfPages;
                        }

                    }
                }

                pageLinks.Append("<div id=\"navbar\"><ul class=\"jallavikPaging\">");

                if (this._currentPage > 1)
                {
                    pageLinks.Append("<li class=\"previous\"><a href=\"#\" onclick=\"EkProductSearch.ReadCategoryFromTree();__LoadSearchResult(EkProductSearch.getArguements(),'control=" + this.ResultTagId + "&amp;__ecmcurrentpage=" + (this._currentPage - 1).ToString() + "');return false;\">" + Connection.api.EkMsgRef.GetMessage("previous") + "&nbsp;</a></li>");
                }

                for (int j = LstrtPage; j <= LendPage; j++)
                {
                    if (this._currentPage == j)
                    {
                        pageLinks.Append("<li class=\"page\">" + j + "</li>");
                    }
                    else
                    {
                        pageLinks.Append("<li class=\"page\"><a href=\"#\" onclick=\"EkProductSearch.ReadCategoryFromTree();__LoadSearchResult(EkProductSearch.getArguements(),'control=" + this.ResultTagId + "&amp;__ecmcurrentpage=" + (j) + "');return false;\">" + j + "</a></li>");
                    }
                }

                if (this._currentPage < numberOfPages)
                {
                    pageLinks.Append("<li class=\"next\"><a href=\"#\" onclick=\"EkProductSearch.ReadCategoryFromTree();__LoadSearchResult(EkProductSearch.getArguements(),'control=" + this.ResultTagId + "&amp;__ecmcurrentpage=" + (this._currentPage + 1).ToString() + "');return false;\">" + Connection.api.EkMsgRef.GetMessage("next") + "</a></li>");
                }
                pageLinks.Append("</ul></div>");

                #endregion

                sb.Append(this._DisplayText.ToString());
                sb.Append(pageLinks.ToString());
                this._callbackresult = sb.ToString();
                sb = null;
            }
            else if (this._DisplayText != null && this._DisplayText.ToString().Length > 0)
            {
                this._callbackresult = this._DisplayText.ToString();
            }
            this._callbackresult += baseJavascript;

        }

        #endregion
        #region Enums
        public enum BasicSearchTypes
        {
            Site,
            HTML,
            Documents,
            Images,
            Multimedia,
            Tags,
            Products
        }
        public enum JsTypes
        {
            Link,
            Embed
        }
        #endregion
        #endregion

    }
}
