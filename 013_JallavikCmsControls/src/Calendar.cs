/*
 * Renders a CMS calendar as a web part. RenderContents calls Fill, Fill calls BuildOutput, and
 * BuildOutput calls ShowCalendar, which fetches markup from Connection.ShowCalendar and stores it
 * as Text. ShowCalendar applies query-string overrides on postbacks, or whenever the query string
 * has keys. It then fills in a date range covering StartDate's month when none is set. The
 * calendar ID is DefaultCalendarID, or a query-string value named by DynamicParameter when that
 * parameter is not static. The two converters at the end supply the designer's dropdown values for
 * DisplayType and DynamicParameter.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Contains all calendar code and display methods as well as web control specific logic.
	/// </summary>
	[DefaultProperty("DefaultCalendarID"),
	 ToolboxItem(false)]
	public class Calendar : EkWebPart
	{
		#region Definitions
		/// <summary>
		/// Set by CheckForPostback. It is true for real postbacks and also for any request whose
		/// query string has keys.
		/// </summary>
		private bool IsPostBack = false;
		private long _CalendarID = 0;
		private string _DynamicParameter = "";
		private string RenderString = string.Empty;
		/// <summary>
		/// A zero-tick date means unset. ShowCalendar replaces it with a default.
		/// </summary>
		private System.DateTime _StartDate;
		private System.DateTime _EndDate;
		/// <summary>
		/// The default view, one of the CalXsltTypeConverter values.
		/// </summary>
		private string _DisplayType = "Month";
		private long _HighlightEventTypeID;
		private long _HighlightEventID;
		private bool _ShowXML;
		#endregion

		#region Properties

		/// <summary>
		/// Specifies the ID of the Calendar to be displayed.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(0),
		Editor(typeof(CalendarUITypeEditor),
		typeof(System.Drawing.Design.UITypeEditor)),
		Description("The default ID of the Calendar to be displayed."),
		Personalizable()]
		public long DefaultCalendarID
		{
			get
			{
				return _CalendarID;
			}
			set
			{
				// Values that IsValid rejects are ignored without any error, and the control stays
				// clean.
				if (IsValid(value))
				{
					SetDirty();
					_CalendarID = value;
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Specifies whether the Calendar ID will come from the QueryString or if it is static.
		/// Static: "None - Use Default", otherwise "Text"
		/// </summary>
		[Bindable(true),
		 Category("Jallavik"),
		 Description("The QueryString to check for a dynamic ID."),
		 TypeConverter(typeof(DynamicCalendarTypeConverter)),
		 DefaultValue("None - Use Default"),
		Personalizable()]
		public string DynamicParameter
		{
			get
			{
				return _DynamicParameter;
			}
			set
			{
				// The value is checked by CheckForSpecialChars before it is stored. Changing it
				// does not mark the control dirty.
				CheckForSpecialChars("DynamicParameter", value);
				_DynamicParameter = value;
			}
		}

		/// <summary>
		/// Specifies the start date the Calendar displays.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("Specify the start date the Calendar displays."),
		Personalizable(),
		WebBrowsable(true),
		WebDisplayName("Start Date"),
		WebDescription("Specify the start date the Calendar displays.")]
		public DateTime StartDate
		{
			get
			{
				return _StartDate;
			}
			set
			{
				// Marks the control dirty only when the value actually changes. ShowCalendar also
				// goes through these setters, so applying defaults can mark the control dirty
				// again.
				if (value != _StartDate)
				{
					this.SetDirty();
					this._StartDate = value;
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Specifies the end date the Calendar displays.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("Specify the end date the Calendar displays."),
		Personalizable(),
		WebBrowsable(true),
		WebDisplayName("End Date"),
		WebDescription("Specify the end date the Calendar displays.")]
		public DateTime EndDate
		{
			get
			{
				return _EndDate;
			}
			set
			{
				if (value != _EndDate)
				{
					this.SetDirty();
					this._EndDate = value;
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Specifies the calendar view.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue("Month"),
		TypeConverter(typeof(CalXsltTypeConverter)),
		Description("Specify the the Calendar view."),
		Personalizable()]
		public string DisplayType
		{
			get
			{
				return _DisplayType;
			}
			set
			{
				if (value != _DisplayType)
				{
					this.SetDirty();
					this._DisplayType = value;
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Specifies the event ID which the Calendar will highlight.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Browsable(false),
		Description("Specify the event ID which the Calendar will highlight."),
		Personalizable()]
		public long HighlightEventID
		{
			get
			{
				return _HighlightEventID;
			}
			set
			{
				// The highlight setters do not mark the control dirty, so a new value shows only
				// on the next rebuild.
				_HighlightEventID = value;
			}
		}

		/// <summary>
		/// Specifies the event type and the Calendar highlights that type of event(s).
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Browsable(false),
		Description("Specify the event type and the Calendar highlights that type of event(s)."),
		Personalizable()]
		public long HighlightEventTypeID
		{
			get
			{
				return _HighlightEventTypeID;
			}
			set
			{
				_HighlightEventTypeID = value;
			}
		}

		/// <summary>
		/// Specifies whether data will be stored in "Text" property (designmode only).
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("Text property will hold raw calendar XML. The Calendar is not visible at runtime."),
		Personalizable()]
		public bool ShowXML
		{
			get
			{
				return _ShowXML;
			}
			set
			{
				if (value != _ShowXML)
				{
					this.SetDirty();
					this._ShowXML = value;
					this.DesignTimeFill();
				}
			}
		}
		#endregion

		#region Helper Methods

		/// <summary>
		/// Resolved again on each read. In dynamic mode it can differ from DefaultCalendarID.
		/// </summary>
		protected long CalendarID
		{
			get
			{
				return GetCalendarID();
			}
		}
		protected bool Static
		{
			get
			{
				DynamicCalendarTypeConverter d = new DynamicCalendarTypeConverter();
				TypeConverter.StandardValuesCollection v = new TypeConverter.StandardValuesCollection(d.GetStandardValues());
				// Static when DynamicParameter is empty or equals "None - Use Default", the
				// converter's second value. "calendar_id" makes it dynamic.
				if (v[1].ToString() == this.DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}
		private long GetDynamicCalendarID()
		{
			try
			{
				// Example: "?calendar_id=12" gives 12. "?calendar_id=abc" makes Convert throw, so
				// DefaultCalendarID is used.
				if (this.Page.Request.QueryString[DynamicParameter] != null)
				{
					return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
				}
				else
				{
					return (DefaultCalendarID);
				}
			}
			catch
			{
				return (DefaultCalendarID);
			}
		}
		private long GetCalendarID()
		{
			// At design time the query string is never consulted.
			if (DesignTime)
			{
				return (DefaultCalendarID);
			}

			if (Static)
			{
				return (DefaultCalendarID);
			}
			else
			{
				return (GetDynamicCalendarID());
			}
		}
		private bool CheckForPostback()
		{
			bool hasData = false;
			try
			{
				if (this.Page.IsPostBack)
				{
					hasData = true;
				}
				else
				{
					if (this.Page.Request.QueryString.HasKeys())
					{
						hasData = true;
					}
				}
			}
			catch { hasData = false; }
			return hasData;
		}
		private string ShowCalendar()
		{
			string strReturn = string.Empty;

			if (false == this.DesignTime)
			{
				// Query-string overrides apply only outside design time and only when there is a
				// postback or a query string.
				IsPostBack = CheckForPostback();
				if (IsPostBack)
				{
					if (System.Web.HttpContext.Current.Request.QueryString["sdate"] != null)
					{
						// A new start date resets EndDate to zero, so it is recomputed below
						// unless "edate" is also present.
						StartDate = DateTime.Parse(System.Web.HttpContext.Current.Request.QueryString["sdate"]);
						EndDate = new DateTime();
					}

					if (System.Web.HttpContext.Current.Request.QueryString["edate"] != null)
					{
						EndDate = DateTime.Parse(System.Web.HttpContext.Current.Request.QueryString["edate"]);
					}

					if (System.Web.HttpContext.Current.Request.QueryString["display"] != null)
					{
						this.DisplayType = System.Web.HttpContext.Current.Request.QueryString["display"];
					}

					if (System.Web.HttpContext.Current.Request.QueryString["calendarID"] != null)
					{
						// This goes through the DefaultCalendarID setter, so an ID that IsValid
						// rejects is ignored. In dynamic mode, CalendarID may still come from
						// DynamicParameter instead.
						DefaultCalendarID = Convert.ToInt64(System.Web.HttpContext.Current.Request.QueryString["calendarID"]);
					}

					if (System.Web.HttpContext.Current.Request.QueryString["evHighlight"] != null)
					{
						HighlightEventID = Convert.ToInt64(System.Web.HttpContext.Current.Request.QueryString["evHighlight"]);
					}

					if (System.Web.HttpContext.Current.Request.QueryString["hEvType"] != null)
					{
						HighlightEventTypeID = Convert.ToInt64(System.Web.HttpContext.Current.Request.QueryString["hEvType"]);
					}

					if (System.Web.HttpContext.Current.Request.QueryString["showxml"] != null)
					{
						// The mere presence of "showxml" turns XML mode on, whatever its value.
						ShowXML = true;
					}
				}
			}

			if (StartDate.Ticks == 0)
			{
				// default to current month
				StartDate = new DateTime(System.DateTime.UtcNow.Year, System.DateTime.UtcNow.Month, 1);
			}

			if (EndDate.Ticks == 0)
			{
				// Moves to the last day of StartDate's month. For example, a start on the 10th of
				// a 30-day month adds 20 days and ends on the 30th.
				EndDate = StartDate.AddDays(DateTime.DaysInMonth(StartDate.Year, StartDate.Month) - StartDate.Day);
			}

			strReturn = Connection.ShowCalendar(CalendarID, LanguageID, this.DisplayType, StartDate, EndDate, HighlightEventID, HighlightEventTypeID, ShowXML);

			return (strReturn);
		}
		#endregion

		#region Methods
		public override void Fill()
		{
			if (Dirty && CallBackCheck())
			{
				// At runtime, also sets the web part title and catalog icon. If constructing
				// CalendarAPI throws, only Title is cleared.
				_FillCount++;
				BuildOutput();
				SetClean();

				if (!DesignTime)
				{
					try
					{
						Jallavik.Cms.CalendarAPI calApi = new Jallavik.Cms.CalendarAPI(this.Connection.api.RequestInformationRef);
						Title = " ";
						CatalogIconImageUrl = this.Connection.api.ApplicationPath + "images/application/icon_document.gif";
						TitleIconImageUrl = "";
					}
					catch
					{
						Title = "";
					}
				}
			}
		} // end Fill
		public override string Wrap(string Html)
		{
			return (Html);
		}
		public override void RenderBeginTag(System.Web.UI.HtmlTextWriter writer)
		{
			// With SuppressWrapperTags set, no opening tag is written.
			if (SuppressWrapperTags)
			{
				return;
			}
			else
			{
				// add a unique Id tag
				writer.AddAttribute(HtmlTextWriterAttribute.Id, this.ID, false);
				if (this.Attributes["style"] != null)
				{
					writer.AddAttribute("style", this.Attributes["style"]);
				}
				// write the begin tag
				string WrapToUse;
				if (false == this.DesignTime)
				{
					WrapTagTypeConverter w = new WrapTagTypeConverter();
					TypeConverter.StandardValuesCollection v = new TypeConverter.StandardValuesCollection(w.GetStandardValues());
					if (WrapTag != v[0].ToString() || WrapTag != v[1].ToString())
					{
						// At runtime, an empty or "(custom)" WrapTag is replaced with the first
						// WrapTagTypeConverter value.
						if (this.WrapTag == string.Empty || WrapTag.ToLower() == "(custom)")
						{
							this.WrapTag = v[0].ToString();
						}
					}
				}

				WrapToUse = WrapTag;
				if (DesignTime)
				{
					// In the designer the tag used is always "br".
					WrapToUse = "br";
				}
				writer.RenderBeginTag(WrapToUse);
			}
		}

		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				// Throws unless the control is inside a server form. The catch then writes the
				// error at design time, or stores it silently at runtime.
				this.Page.VerifyRenderingInServerForm(this);
				this.Title = ("Calendar Control");

				bool Message = false;
				if (this.Text.Trim() == String.Empty)
				{
					Message = true;
				}
				Fill();

				// When ShowXML or Hide is set, a placeholder naming the calendar ID is written
				// instead of the markup.
				if (!this.Hide && !ShowXML)
				{
					writer.Write(Wrap(Text));
				}
				else
				{
					writer.Write(DesignTimeParse("Calendar[ID=" + DefaultCalendarID.ToString() + "]"));
				}
				if (Message)
				{
					this.ClearText();
				}
				base.RenderContents(writer);
			}
			catch (Exception Ex)
			{
				if (DesignTime)
				{
					writer.Write(ErrorNotice);
					writer.Write(Ex.ToString());
				}
				else
				{
					_Error = Ex.ToString();
				}
			}
		}
		protected override void BuildOutput()
		{
			// Cleared first because BuildOutput reads Text, and the Text getter calls BuildOutput
			// while the control is dirty. Without this, the two would call each other.
			SetClean();

			if (Text.Trim() == string.Empty)
			{
				try
				{
					string filepath = "";
					filepath = this.Connection.api.ApplicationPath + "csslib/calendarStyles.css";
					this.RegisterStylesheet(filepath, "JallavikCalendarCSS");

					string xml = ShowCalendar();
					// A blank result from the calendar service becomes the placeholder text.
					if (xml.Trim().Length > 0)
					{
						Text = xml;
					}
					else
					{
						Text = DesignTimeParse("Calendar[ID=" + CalendarID.ToString() + "]");
					}

				} // end try
				catch (WsDneException)
				{
					Text = DesignTimeParse("Calendar[ID=" + CalendarID.ToString() + "]");
				}
				catch (NullReferenceException)
				{
					Text = DesignTimeParse("Calendar[ID=" + CalendarID.ToString() + "]");
				}
				catch (Exception e)
				{
					Text = DesignTimeParse("Calendar[ID=" + CalendarID.ToString() + "] - Error");
					_Error = e.ToString();
				}
			}
		} // end build output
		public override string Text
		{
			get
			{
				// Reading Text rebuilds when the control is dirty, so output changes right after a
				// property change. BuildOutput still does nothing if Text is already non-empty.
				if (Dirty)
				{
					BuildOutput();
				}
				return (base.Text);
			}
			set
			{
				base.Text = value;
			}
		}
		#endregion
	}

	internal class CalXsltTypeConverter : DynamicParameterTypeConverter
	{
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			// The views the designer offers for DisplayType.
			return new TypeConverter.StandardValuesCollection(new string[] { "Month", "Day", "Inline", "MonthUpWithEvent" });
		}
	}

	internal class DynamicCalendarTypeConverter : DynamicParameterTypeConverter
	{
		// Edits a parameter name (of the querystring).
		// Static if value is "None - Use Default"; otherwise
		// Dynamic if a valid querystring variable is chosen (i.e. ID)
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			// The order matters: Static compares DynamicParameter against index 1.
			return new TypeConverter.StandardValuesCollection(
				new string[] { "", "None - Use Default", "calendar_id" });
		}
	}
}
