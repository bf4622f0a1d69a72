using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using System.Xml.XPath;
using Jallavik.Cms;
using System.Net;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Controls
{
  /// <summary>
	/// Jallavik's RSS Feed Display Control. It allows you to extract information from an RSS feed. It can return all or the first few elements.
	/// </summary>
  public class RssAggregator : EkXsltWebPart, IEnumerator, IEnumerable, IListSource, IDataSource
  {
      #region Local Vars
      private string _Url = string.Empty;
      private int _MaxNumber;
      private int index = -1;
      private RssItemBase[] _Item2;
      private RssItem _Item = new RssItem();
      private string _rssTemplate = string.Empty;
      private EkWebControl.ItemLinkTargets _itemLinkTarget;

      ///<summary>
      ///Specifies the target attribute of the link.
      ///</summary>
      ///<value>The target attribute of the link.</value>
      [
      Bindable(true),
      Category("Jallavik"),
      Description("The target attribute of the link."),
      DefaultValue(EkWebControl.ItemLinkTargets._self),
      Personalizable,
      WebBrowsable
      ]
      public EkWebControl.ItemLinkTargets LinkTarget
      {
          get
          {
              return this._itemLinkTarget;
          }
          set
          {
              SetDirty();
              _itemLinkTarget = value;
              DesignTimeFill();
          }
      }

      /// <summary>
      /// Specifies URL of the RSS Feed to be polled.
      /// </summary>
      /// <value>The RSS Feed URL for this Control.</value>
      [
      Bindable(true),
      Category("Jallavik"),
      Description("Gets or Sets the RSS Feed URL for this Control."),
      DefaultValue(""),
      Personalizable,
      WebBrowsable
      ]
      public string URL
      {
          get
          {
              return this._Url;
          }
          set
          {
              if (_Url != value)
              {
                  SetDirty();
                  _Url = value;
                  DesignTimeFill();
              }
          }
      }

      /// <summary>
      /// Specifies the maximum number of results to fetch. If set to 0 (zero), then all results are returned.
      /// </summary>
      /// <value>The maximum number of results to fetch.</value>
      [
      Bindable(true),
      Category("Jallavik"),
      Description("The maximum number of results to fetch. If set to zero, there is no limit."),
      DefaultValue(0),
      Personalizable,
      WebBrowsable
      ]
      public int MaxResults
      {
          get
          {
              return this._MaxNumber;
          }
          set
          {
              if ((this._MaxNumber != value) && (value >= 0))
              {
                  this._MaxNumber = value;
                  SetDirty();
                  DesignTimeFill();
              }
          }
      }

      ///<summary>
      /// This Control inherits the WrapTag property, but this control should not allow it
      /// as it generates its own list of results.  It always uses a div tag.
      /// If you set this control to be contained by a list tag (like <ul> or <ol>), then something will not render properly and the VS designer will crash upon startup.
      ///</summary>
      ///<value>This control should not set the WrapTag, and therefore this property is not used.</value>
      [Browsable(false)]
      public override string WrapTag
      {
          get
          {
              return "div";
          }
          set
          {
              base.WrapTag = "div";
          }
      }

      #endregion

    #region Constructor

    /// <summary>
    /// Initialize a new Jallavik RssAggregator user control instance.
    /// </summary>
    public RssAggregator()
    {
    }
    #endregion

    #region Helper Function
    private void ReadAll()
    {
      // if web server can't handle TransferEncoding 'chunked' messages, you need to explicitly set the accepted http-header on the target response.
      try
      {
        int index = 0;
        HttpWebRequest req = WebRequest.Create(this.URL) as HttpWebRequest;

        req.Accept = "*/*";                                                 // be prepared to receive any content
        req.UserAgent = this.Page.Request.ServerVariables["HTTP_USER_AGENT"]; // <- should be present by any request

        HttpWebResponse resp = req.GetResponse() as HttpWebResponse;
        XmlTextReader reader = new XmlTextReader(resp.GetResponseStream());
        reader.XmlResolver = null;

        XmlDoc.Load(reader);

        System.Xml.XmlNamespaceManager nsmgr = null;
        bool usenamespacemanager = false;

        XmlNode title_node = XmlDoc.SelectSingleNode("rss/channel/title");
        if (title_node != null)
        {
            Title = title_node.InnerXml;
        }

        XmlNodeList list = XmlDoc.SelectNodes("rss/channel/item");
        if (list.Count == 0) //Test if RDF 1.0 format is being used
        {
            System.Xml.XPath.XPathDocument xpd = new System.Xml.XPath.XPathDocument(reader);
            System.Xml.XPath.XPathNavigator xpn = xpd.CreateNavigator();

            nsmgr = new System.Xml.XmlNamespaceManager(xpn.NameTable);
            nsmgr.AddNamespace("rdf", "http://www.w3.org/1999/02/22-rdf-syntax-ns#");
            nsmgr.AddNamespace("rss", "http://purl.org/rss/1.0/");
            
            xpn.MoveToRoot();
            list = XmlDoc.SelectNodes("rdf:RDF/rss:item", nsmgr);
            usenamespacemanager = true;
        }

        if (_MaxNumber > 0)
        {
            _Item2 = new RssItemBase[Math.Min(_MaxNumber, list.Count)];
        }
        else
        {
            _Item2 = new RssItemBase[list.Count];
        }

        foreach (XmlNode node in list)
        {
          if (_MaxNumber > 0)
          {
            if (index >= _MaxNumber)
            {
              break;
            }
          }
          this._Item2[index] = new RssItemBase();
          XmlNode titleNode = null;
          XmlNode descNode = null;
          XmlNode linkNode = null;
          if (usenamespacemanager)
          {
              titleNode = node.SelectSingleNode("rss:title", nsmgr);
              descNode = node.SelectSingleNode("rss:description", nsmgr);
              linkNode = node.SelectSingleNode("rss:link", nsmgr);
          }
          else
          {
              titleNode = node.SelectSingleNode("title");
              descNode = node.SelectSingleNode("description");
              linkNode = node.SelectSingleNode("link");
          }
          if (titleNode != null)
          {
              this._Item2[index].Title = titleNode.InnerText.ToString();
          }
          
          if (linkNode != null)
          {
              this._Item2[index].Link = linkNode.InnerText.Replace("&", "&amp;").ToString();
          }

          string _itemdescribe = "";
          if (descNode != null)
          {
              _itemdescribe = descNode.InnerXml.ToString ();
          }

          if (_itemdescribe.Length > 0)
            {
            if (_itemdescribe.IndexOf("<![CDATA[") == 0)
            {
                _itemdescribe = _itemdescribe.Substring("<![CDATA[".Length);
                _itemdescribe = _itemdescribe.Substring(0, _itemdescribe.Length - "]]>".Length);
            }
            this._Item2[index].Description = HttpUtility.HtmlDecode(_itemdescribe);
            }

          if (node.SelectSingleNode("datePosted") != null && node.SelectSingleNode("datePosted").InnerText != String.Empty)
          {
            this._Item2[index].DatePosted = System.Convert.ToDateTime(node.SelectSingleNode("datePosted").InnerXml.ToString());
          }
          index++;
        }
        if (_MaxNumber > 0)
        {
          index = _MaxNumber;
          for (; index < list.Count; index++)
          {
            list[index].RemoveAll();
          }
        }

        #region build output
        if (_Item2.Length != 0)
        {
          _rssTemplate = LoadTemplate();
          _DisplayText = new System.Text.StringBuilder();
          if (_rssTemplate.Length > 0)
          {
            if (_rssTemplate.IndexOf("div") != -1)
            {
              _DisplayText.Append("<ul id=\"" + this.ID + "_ul \">");
            }
            else
            {
              _DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">");
            }
          }
          this._Item.Tables[0].Rows.Clear();
          Reset();
          int numArticles = 0;
          try
          {
            numArticles = _Item2.Length;
          }
          catch { }
          
          for (int i = 0; i < numArticles; i++)
          {
            try
            {
              RssItem._ItemRow newRow = (RssItem._ItemRow)_Item.Tables[0].NewRow();
              newRow.Title = _Item2[i].Title;
              newRow.Description = _Item2[i].Description;

              // decode it in case it has XML in it for default XSLT processing that will replace <>'s
              this._Item2[i].Link = System.Web.HttpUtility.HtmlDecode(this._Item2[i].Link);

              newRow.Link = this._Item2[i].Link.Replace("&", "&amp;");
              newRow.DatePosted = this._Item2[i].DatePosted;
              string _linktarget = "";
              if (this.LinkTarget != EkWebControl.ItemLinkTargets.none)
              {
                  _linktarget = " target=\"" + this.LinkTarget.ToString() + "\"";
              }
              string _encodedTitle = EkFunctions.HtmlEncode(this._Item2[i].Title);
              string strLink = "<a href=\"" + EkFunctions.HtmlEncode(this._Item2[i].Link) + "\" title=\"" + _encodedTitle + "\" " + _linktarget + ">" + _encodedTitle + "</a>";

              if (_rssTemplate.Length > 0)
              {
                if (_rssTemplate.IndexOf("div") != -1)
                {
                  _DisplayText.Append("<li>");
                    _DisplayText.Append(String.Format(_rssTemplate,
                      "Title",
                      _encodedTitle));
                    _DisplayText.Append(String.Format(_rssTemplate,
                      "Teaser",
                      EkFunctions.HtmlEncode(this._Item2[i].Description)));
                    _DisplayText.Append(String.Format(_rssTemplate,
                      "QuickLink",
                      EkFunctions.HtmlEncode(this._Item2[i].Link)));
                    _DisplayText.Append(String.Format(_rssTemplate,
                      "DateModified",
                      this._Item2[i].DatePosted));
                  _DisplayText.Append("</li>");
                }
                else
                {
                  _DisplayText.Append(String.Format(
                   _rssTemplate,
                    strLink,
                    EkFunctions.HtmlEncode(this._Item2[i].Description), ""));
                }
              }

              _Item.Tables[0].Rows.Add(newRow);
              MoveNext();
            }
            catch (Exception ex)
            {
              this._Error = ex.ToString();
            }
          }
          if (_rssTemplate.Length > 0)
          {
            if (_rssTemplate.IndexOf("div") != -1)
            {
              _DisplayText.Append("</ul>");
            }
            else
            {
              _DisplayText.Append("</table>");
            }
          }
        }
        
        #endregion
      }
      catch (Exception ex)
      {
        this._Error = ex.Message.ToString();
      }
    }

    private string GetSampleXslt(bool ShowTeaser)
    {
      System.Text.StringBuilder sb = new System.Text.StringBuilder();
      try
      {
        sb.Append("<!-- retrieve RSS feed(s) and convert to HTML. -->\n");
        sb.Append("<xsl:stylesheet xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\"\n");
        sb.Append("\txmlns:dc=\"http://purl.org/dc/elements/1.1/\" version=\"1.0\">\n");
        sb.Append("<xsl:output method=\"html\"/>\n");
        sb.Append("<xsl:param name=\"headerInfo\"/>\n");
        sb.Append("<xsl:template match=\"/\">\n");
        sb.Append("<table>\n");
        sb.Append("\t<th><xsl:value-of select=\"$headerInfo\"/></th>\n");
        sb.Append("\t<tr>\n");
        sb.Append("\t<td>\n");
        sb.Append("\t\t<xsl:apply-templates />\n");
        sb.Append("\t</td>\n");
        sb.Append("</tr>\n");
        sb.Append("</table>\n");
        sb.Append("</xsl:template>\n");
        sb.Append("<!-- Named template outputs HTML a element with href link and RSS\n");
        sb.Append("\tdescription as title to show up in mouseOver message. -->\n");
        sb.Append("<xsl:template name=\"a-element\">\n");
        sb.Append("\t<xsl:element name=\"a\">\n");
        sb.Append("\t<xsl:attribute name=\"href\">\n");
        sb.Append("\t\t<xsl:apply-templates select=\"*[local-name()='link']\"/>\n");
        sb.Append("\t</xsl:attribute>\n");
        if (!ShowTeaser)
        {
          sb.Append("\t<xsl:attribute name=\"title\">\n");
          sb.Append("\t\t<xsl:apply-templates select=\"*[local-name()='description']\"/>\n");
          sb.Append("\t</xsl:attribute>\n");
        }
        sb.Append("\t<xsl:attribute name=\"target\">_blank</xsl:attribute>\n");
        sb.Append("\t<xsl:value-of select=\"*[local-name()='title']\"/>    \n");
        sb.Append("\t</xsl:element>\n");
        if (ShowTeaser)
        {
          sb.Append("\t<!-- comment out this section to hide description -->\n");
          sb.Append("\t<br/>\n");
          sb.Append("\t<xsl:value-of select=\"*[local-name()='description']\"/>\n");
          sb.Append("\t<!-- /comment out this section to hide description -->\n");
        }
        sb.Append("</xsl:template>\n");
        sb.Append("<!-- Output RSS channel name as HTML a link inside of h1 element. -->\n");
        sb.Append("<xsl:template match=\"*[local-name()='channel']\">\n");
        sb.Append("\t<!-- xsl:element name=\"h1\" -->\n");
        sb.Append("\t<xsl:call-template name=\"a-element\"/>\n");
        sb.Append("\t<!-- /xsl:element --> \n");
        sb.Append("\t<!-- Following line for RSS .091 -->\n");
        sb.Append("\t<xsl:apply-templates select=\"*[local-name()='item']\"/>\n");
        sb.Append("</xsl:template>\n");
        sb.Append("<!-- Output RSS item as HTML a link inside of p element. -->\n");
        sb.Append("<xsl:template match=\"*[local-name()='item']\">\n");
        if (this._MaxNumber > 0)
        {
          sb.Append(" <xsl:if test=\"position() &lt; " + this._MaxNumber + "\">");
        }
        sb.Append("\t\t<xsl:element name=\"p\">\n");
        sb.Append("\t\t<xsl:call-template name=\"a-element\"/>\n");
        sb.Append("\t\t<xsl:text> </xsl:text>\n");
        sb.Append("\t\t</xsl:element>\n");
        if (_MaxNumber > 0)
        {
          sb.Append(" </xsl:if>");
        }
        sb.Append("</xsl:template>\n");
        sb.Append("</xsl:stylesheet>\n");
      }
      catch (Exception ex)
      {
        this._Error = ex.Message.ToString();
      }
      return sb.ToString();
    }
    #endregion

    #region Framework part override

    /// <summary>
    /// Recollects all your Jallavik RssAggregator control information and updates your control accordingly.
    /// </summary>
    public override void Fill()
    {
      if ((Dirty && DesignTime) ||
          (!DesignTime && Dirty && CallBackCheck()))
      {
        this._FillCount++;
        ReadAll();
        this.BuildOutput();
        this.SetClean();
      }
    }

    /// <summary>
    /// Outputs your Jallavik RssAggregator control.
    /// </summary>
    /// <param name="writer">Type of output.</param>
    protected override void RenderContents(HtmlTextWriter writer)
    {
      try
      {
        bool textEmpty = false;
        if (this.Text.Trim() == String.Empty)
        {
          textEmpty = true;
        }
        Fill();
        if (!this.Hide)
        {
          writer.Write(this.Text);
        }
        else
        {
          writer.Write(this.DesignTimeParse("RssAggregator[Url=" + this.URL.ToString() + "]"));
        }
        if (textEmpty == true)
        {
          ClearText();
        }
        base.RenderContents(writer);
      }
      catch (Exception ex)
      {
        writer.Write(ErrorNotice);
        _Error = ex.ToString();
      }
    }

    protected override void BuildOutput()
    {
      if (this.Text.Trim() == String.Empty)
      {
        Title = " ";
        try
        {
          String displayString = this.GetDisplayString();
          if (displayString.Trim() != String.Empty)
          {
            this.Text = displayString;
          }
          else
          {
              this.Text = this.DesignTimeParse("RssAggregator[Url=None]");
          }
        }
        catch (WsDneException)
        {
          this.Text = this.DesignTimeParse("RssAggregator[Url=" + this.URL.ToString() + "]");
        }
        catch (NullReferenceException)
        {
          this.Text = this.DesignTimeParse("RssAggregator[Url=" + this.URL.ToString() + "]");
        }
        catch (Exception ex)
        {
          this.Text = this.DesignTimeParse("RssAggregator[Url=" + this.URL.ToString() + "] - Error occured");
          this._Error = ex.ToString();
        }
      }
    }
    #endregion

    #region IEnumberator, IEnumberable and data handling

    /// <summary>
    /// Sets the enumerator to its initial position, which is before the first element in the collection.
    /// </summary>
    public void Reset()
    { index = 0; }

    /// <summary>
    /// Gets the current RssItem from this object's data collection.
    /// </summary>
    [Browsable(false)]
    public object Current
    {
      get
      {
        if (this.Count > 0)
        {
          return (this._Item.Tables[0].Rows[index]);
        }
        return (String.Empty);
      }
    }

    /// <summary>
    /// Returns the next item in this object's RssItem data collection.
    /// </summary>
    /// <returns>Returns true if the next element is read successfully; false if there are no more elements.</returns>
    public bool MoveNext()
    {
      index++;
      return index < Count;
    }

    /// <summary>
    /// Gets the RssItems collection object that can be synchronized. 
    /// </summary>
    [Browsable(false)]
    public bool IsSynchronized
    {
      get { return this._Item.Tables[0].Rows.IsSynchronized; }
    }

    /// <summary>
    /// Gets the number of RssItems contained by this RssItems collection. 
    /// </summary>
    [Category("Data"), Description("Indicates the number of elements in your Collection.")]
    public int Count
    {
      get 
      {
        try
        {
          return this._Item.Tables[0].Rows.Count;
        }
        catch
        {
          return 0;
        }
      }
    }

    /// <overloads>
    /// Returns the number of elements in your Collection.
    /// </overloads>
    /// <summary>Copies the elements of this Array to the specified one-dimensional Array, starting at the specified destination array index.</summary>
    /// <param name="array">The array that is the destination of the elements copied from the Collection. The array must have zero-based indexing.</param>
    /// <param name="i">The zero-based index in array at which copying begins.</param>
    public void CopyTo(System.Array array, int i)
    { this._Item.Tables[0].Rows.CopyTo(array, i); }

    /// <summary>
    /// Gets an object that can be used to synchronize access to the RssItems collection.
    /// </summary>
    [Browsable(false)]
    public object SyncRoot
    { get { return this._Item.Tables[0].Rows.SyncRoot; } }

    /// <overloads>
    /// Returns an Enumerator that iterates through your Collection.
    /// </overloads>
    /// <summary>Returns an enumerator that iterates through this instance.</summary>
    /// <returns>An IEnumerator that can be used to iterate through this instance.</returns>
    public IEnumerator GetEnumerator()
    { return this._Item.Tables[0].Rows.GetEnumerator(); }

    /// <summary>
    /// Returns view instance that is the data source for this control.
    /// </summary>
    public DataSourceView GetView(string viewName)
    {
      if (_dsv == null)
      {
        _dsv = new EkDataSourceView(this, this.ID, _Item);
      }
      return _dsv;
    }

    /// <summary>
    /// Returns collection of view names that this data source can provide.
    /// </summary>
    /// <value>The names of the views available for this data source.</value>
    public ICollection GetViewNames()
    {
      return new ArrayList(1) {"RssAggregatorResult"};
    }

    /// <summary>
    /// Event handler that is raised when a data source has changed. Used by Microsoft controls at design time.
    /// </summary>
    event EventHandler IDataSource.DataSourceChanged
    {
      add { Events.AddHandler(_OnDataSourceChanged, value); }
      remove { Events.RemoveHandler(_OnDataSourceChanged, value); }
    }

    /// <summary>
    /// Retrieves the RSS item for the specified row.
    /// <param name="i">Aggregated information in the RSS Feed to be returned.</param>
    /// </summary>
    public RssItem._ItemRow this[int i]
    {
        get
        {
            return (RssItem._ItemRow)this._Item.Tables[0].Rows[i];
        }
    }

    /// <summary>
    /// Retrieves the items of the RSS feed.
    /// </summary>
    [Browsable(false)]
    public RssItemBase[] EkItems
    {
      get { return this._Item2; }
    }

    /// <summary>
    /// Determines whether the collection represents a collection of <see cref="T:System.Collections.IList"></see> objects.
    /// </summary>
    /// <value></value>
    /// <returns>
    /// true if the collection is a collection of IList objects; otherwise, false.
    /// </returns>
    public bool ContainsListCollection
    {
        get { return ((System.ComponentModel.IListSource)this._Item.Tables[0]).ContainsListCollection; }
    }

    /// <summary>
    /// Returns an IList that can be bound to a data source from an object that does not implement an IList itself.
    /// </summary>
    /// <remarks>
    /// The DataSource property of a control must be set to an object that implements an IListSource or IList interface. However, not all data source objects implement these interfaces. 
    /// When the DataSource property is set to an object that does not implement either of these interfaces, the GetList method is automatically called on the object. This method 
    /// serves to create an IList object that is accessible to the control. If the data source is an IListSource object, then the IList object returned GetList method 
    /// created from the IList object.
    /// </remarks>
    /// <returns>
    /// An IList that can be bound to a data source from the object.
    /// </returns>
    public IList GetList()
    {
        return ((System.ComponentModel.IListSource)this._Item.Tables[0]).GetList();
    }

      // key for saving registered event
    private static object _OnDataSourceChanged = new object();
    #endregion
  }

  /// <summary>
  /// Contains the RSS values returned by the RssAggregator object.
  /// </summary>
  public class RssItemBase
  {
    /// <summary>
    /// Title of the RSS feed.
    /// </summary>
    public String Title = "";
    /// <summary>
    /// Link to the RSS feed.
    /// </summary>
    public String Link = "";
    /// <summary>
    /// Description of the RSS feed        
    /// </summary>
    public String Description = "";
    /// <summary>
    /// Date the RSS feed was posted.
    /// </summary>
    public System.DateTime DatePosted = new System.DateTime(0);

    /// <summary>
    /// Initialize a new Jallavik RssAggregator Item instance.
    /// </summary>
    public RssItemBase()
    {
    }
  }
}
