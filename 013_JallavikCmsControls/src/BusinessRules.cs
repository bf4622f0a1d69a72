/*
 * Evaluates a business-rules ruleset while the page renders and writes the combined output of the
 * rule actions as the control's Text. RenderContents calls Fill. When the control is dirty, Fill
 * runs BuildOutput. BuildOutput loads the ruleset, gives it the request data, runs each active
 * rule and its actions, and stores one boolean per rule in Result. Wrap runs afterwards and reads
 * _stmp and _iruleid, which BuildOutput sets, so BuildOutput must run first. For editors, Wrap
 * places the output in a toolbar and either swaps the "~[~~]~" marker for an icon or removes it.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Text;
using System.Web;
using System.Web.UI;

using Jallavik.Cms.RulesEngine;
using Jallavik.Cms.Common;
using Jallavik.Cms.ToolBar;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Handles Business Rules Ruleset evaluation and functions.
	/// </summary>
	[DefaultProperty("Text"),
	ToolboxData("<{0}:BusinessRules runat=server></{0}:BusinessRules>")]
	public class BusinessRules : EkWebControl
	{
		#region Definitions
		/// <summary>
		/// Collects the output of every action during one BuildOutput run and is created fresh on
		/// each run.
		/// </summary>
		private StringBuilder _sbOutput;
		/// <summary>
		/// Lookup key used only when RuleID is not positive: host, URL, ClientID and ID joined with
		/// no separators.
		/// </summary>
		private string _sidentifier = "";
		/// <summary>
		/// Icon HTML that Wrap puts in place of the marker. It is set only for logged-in users or
		/// user ID 1 and otherwise stays empty.
		/// </summary>
		private string _stmp = "";
		private long _iruleid = 0;
		private RuleSet br;
		private NameValueCollection _userparams = new NameValueCollection();
		/// <summary>
		/// Stays null until a ruleset with at least one rule has been evaluated.
		/// </summary>
		private bool[] _bresult;
		#endregion

		#region Properties
		/// <summary>
		/// Gets the control's wrap tag.
		/// </summary>
		[Browsable(false)]
		public string WrapTag
		{
			get
			{
				// Always "div". OnInit copies it to the base class.
				return ("div");
			}
		}
		/// <summary>
		/// The ID number of the Ruleset to evaluate.
		/// </summary>
		[Bindable(true),
		 Category("Jallavik"),
		 DefaultValue(0),
		 Localizable(true),
		 Description("The ID number of the Ruleset to evaluate."),
		 Editor(typeof(RulesetUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public long RuleID
		{
			get
			{
				return _iruleid;
			}
			set
			{
				// Marks the control dirty before storing the ID, so the next Fill evaluates the
				// new ruleset again.
				SetDirty();
				_iruleid = value;
				DesignTimeFill();
			}
		}
		/// <summary>
		/// User Defined parameters that can be evaluated in rules.
		/// </summary>
		[Bindable(true),
		 Category("Jallavik"),
		 Localizable(true),
		 Description("User Defined parameters that can be evaluated in rules."),
		 Browsable(false)]
		public NameValueCollection Parameters
		{
			get
			{
				return (_userparams);
			}
			set
			{
				// These values reach the rules as the "user" environment.
				_userparams = value;
				SetDirty();
			}
		}
		/// <summary>
		/// An array of boolean values representing the results of the evaluations.
		/// </summary>
		[Bindable(true),
		 Category("Jallavik"),
		 Localizable(true),
		 Description("An array of boolean values representing the results of the evaluations.")]
		public bool[] Result
		{
			get
			{
				// Indexed in the same order as the ruleset's Rules. An inactive rule gets false.
				return (_bresult);
			}
		}
		#endregion

		#region Events
		protected override void OnInit(System.EventArgs e)
		{
			// Set before base.OnInit so the base class wraps the control in a div.
			base.WrapTag = this.WrapTag;
			base.OnInit(e);
		}
		#endregion

		#region Methods
		public override void Fill()
		{
			// Rebuilds only when dirty and CallBackCheck allows it. SetClean stops a second
			// evaluation until a property marks the control dirty again.
			if (Dirty && CallBackCheck())
			{
				_FillCount++;
				BuildOutput();
				SetClean();
			}
		}
		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				// Records whether Text was empty before Fill, so generated Text is cleared after
				// it is written and is rebuilt on the next render.
				bool Message = false;
				if (this.Text.Trim() == String.Empty)
				{
					Message = true;
				}
				Fill();
				if (!this.Hide)
				{
					writer.Write(Wrap(this.Text));
				}
				else
				{
					writer.Write(DesignTimeParse("Business Rules"));
				}
				if (Message)
				{
					ClearText();
				}
				base.RenderContents(writer);
			}
			catch (Exception e)
			{
				// Error details are written into the output only at design time. At runtime they
				// go to _Error and nothing is rendered.
				if (DesignTime)
				{
					writer.Write(ErrorNotice);
					writer.Write(e.ToString());
				}
				else
				{
					_Error = e.ToString();
				}
			}
		}
		protected override void BuildOutput()
		{
			// A Text value that is already set skips evaluation completely.
			if (Text.Trim() == String.Empty)
			{
				try
				{
					_bresult = null; //clear result
					if (DesignTime)
					{
						Text = "Business Rules";
					}
					else
					{
						_sbOutput = new StringBuilder();
						bool[] results = null;
						NameValueCollection form = new NameValueCollection();
						NameValueCollection qs = new NameValueCollection();
						NameValueCollection env = new NameValueCollection();
						_sidentifier = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + this.ClientID + this.ID;

						// The marker goes first so Wrap can later replace it with the icon or
						// remove it.
						if (this.Connection.IsLoggedIn() || this.Connection.UserID() == 1)
						{
							_stmp = "<img src=\"" + this.Connection.api.AppImgPath + "icon_businessrule.gif\" border=\"0\">Business Rules<br/>";
							_sbOutput.Append("~[~~]~");
						}

						// A positive RuleID takes priority. Otherwise the ruleset is looked up by
						// the page-and-control identifier.
						if (_iruleid > 0)
						{
							br = this.Connection.GetRulesetByID(_iruleid);
						}
						else
						{
							br = this.Connection.GetRulesetByIdentifier(_sidentifier);
						}
						if (br != null)
						{
							// Stores the ID that was found, so Wrap passes it to the toolbar.
							_iruleid = br.ID;
							// Cookies are flattened into name/value pairs before they are
							// registered. The five environment names are what rules can refer to.
							env = ConvertToNVC(Context.Request.Cookies);
							br.AddEnvironment("cookie", env);
							form = Context.Request.Form;
							br.AddEnvironment("form", form);
							qs = Context.Request.QueryString;
							br.AddEnvironment("querystring", qs);
							br.AddEnvironment("user", _userparams);
							br.AddEnvironment("servervariables", Context.Request.ServerVariables);
							if (br.Rules.Length > 0)
							{
								results = new bool[br.Rules.Length];
								for (int i = 0; i < br.Rules.Length; i++)
								{
									if (br.Rules[i].Active)
									{
										// The actions are processed after execute whatever boolean
										// it returns.
										results[i] = br.Rules[i].execute();
										for (int a = 0; a < br.Rules[i].Actions.Length; a++)
										{
											string action = br.Rules[i].Actions[a].ActionName;
											// process the action
											switch (action)
											{
												case "show-content":
													{
														// The "id" parameter selects the content. Content
														// and Forms items that have a display XSLT are
														// transformed; all other items emit raw Html.
														ContentBase cbase = Connection.GetContentByID(Convert.ToInt64(br.Rules[i].Actions[a].Parameters["id"]));
														if ((cbase.ContentType == EkEnumeration.CMSContentType.Content) || (cbase.ContentType == EkEnumeration.CMSContentType.Forms))
														{
															if (cbase.PackageDisplayXslt.Length > 0)
															{
																br.Rules[i].Actions[a].Output = TransformXsltPackage(cbase.Html, cbase.PackageDisplayXslt);
															}
															else
															{
																br.Rules[i].Actions[a].Output = cbase.Html;
															}
														}
														else
														{
															br.Rules[i].Actions[a].Output = cbase.Html; // render html output
														}
														break;
													}
												case "set-cookie":
													{
														// Builds the cookie from the "cookie" and "value"
														// parameters. It does not set Output, so the
														// action's existing Output is emitted.
														HttpCookie mycookie = new HttpCookie(br.Rules[i].Actions[a].Parameters["cookie"].ToString());
														mycookie.Value = br.Rules[i].Actions[a].Parameters["value"].ToString();
														mycookie.Expires = new DateTime(DateTime.UtcNow.AddYears(10).Year, 11, 12);
														Context.Response.AppendCookie(mycookie);
														break;
													}
												case "show-calendar":
													{
														// A child Calendar shares this page, takes its
														// calendar ID from the "id" parameter, and is filled
														// at once.
														Calendar cal = new Calendar();
														cal.Page = Page;
														cal.DefaultCalendarID = Convert.ToInt64(br.Rules[i].Actions[a].Parameters["id"]);
														cal.Fill();
														br.Rules[i].Actions[a].Output = cal.ToString();
														break;
													}
											}
											// Each action's output sits between two matching HTML
											// comments that name the action. Unrecognised action
											// names still emit their existing Output.
											_sbOutput.Append("<!-- " + br.Rules[i].Actions[a].ActionName + " -->" + System.Environment.NewLine);
											_sbOutput.Append(br.Rules[i].Actions[a].Output + System.Environment.NewLine);
											_sbOutput.Append("<!-- " + br.Rules[i].Actions[a].ActionName + " -->" + System.Environment.NewLine);
										}
									}
									else
									{
										// Inactive rules are not executed and their actions are
										// skipped.
										results[i] = false;
									}
								}
								_bresult = results;// set bool[] results
							}
						}

						// Text is set even when no ruleset is found, and then holds only the
						// marker or nothing.
						Text = _sbOutput.ToString();
					}
				}
				catch (WsDneException)
				{
					// No exception detail is recorded for this case or for a
					// NullReferenceException. Only the general case below stores _Error.
					Text = DesignTimeParse("Business Rules - WebService Not Found");
				}
				catch (NullReferenceException)
				{
					//Tell them that this control has no content assigned
					Text = DesignTimeParse("Business Rules");
				}
				catch (Exception e)
				{
					Text = DesignTimeParse("Business Rules - Error");
					_Error = e.ToString();
				}
			}
		}
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
			}
		}
		/// <summary>
		/// Changes output only at runtime for users who pass the IsLoggedIn permission check
		/// outside preview mode. For other runtime viewers it strips the marker, and at design time
		/// it returns the HTML unchanged.
		/// </summary>
		public override string Wrap(string Html)
		{
			string Ret;
			int origLength = 0;
			string temp = "";

			if (this.RunTime)
			{
				if (this.Connection.api.EkContentRef.IsAllowed(0, 0, "users", "IsLoggedIn", 0) && (false == this.Connection.api.CmsPreview))
				{
					try
					{
						EkWebMenu oTool = (EkWebMenu)this.Connection.api.CreateToolbarObj();
						origLength = Html.Length;

						oTool.MenuContent.Append(Html);
						if (_iruleid == 0)
						{
							// ObjectTitle is set only when no ruleset ID is known. It gets the
							// same identifier BuildOutput used for lookup.
							oTool.ObjectInformation.ObjectTitle = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + this.ClientID + this.ID;
						}
						oTool.ObjectInformation.ObjectId = _iruleid;
						oTool.ObjectInformation.ObjectLanguage = this.Connection.api.RequestInformationRef.ContentLanguage;
						oTool.DisplayType.DisplayType = oTool.DisplayType.BusinessRule;

						temp = oTool.Render().ToString();

						// Example: 400 characters of HTML rendered as 520 characters gives 120,
						// which is over 100, so the icon is inserted. If the toolbar adds 100 or
						// fewer characters, the marker is removed.
						if (((temp.Length) - origLength) > 100)
						{
							//ADD the image_tag
							Ret = temp.Replace("~[~~]~", _stmp);
						}
						else
						{
							//delete
							Ret = temp.Replace("~[~~]~", "");
						}
					}
					catch
					{
						// If building the toolbar fails, the HTML is returned as is, marker
						// included.
						Ret = Html;
					}

				}
				else
				{
					Ret = Html;
					Ret = Ret.Replace("~[~~]~", "");
				}
			}

			else
			{
				Ret = Html;
			}
			return (Ret);
		}
		/// <summary>
		/// Converts a System.Web.HttpCookieCollection to a System.Collections.Specialized.NameValueCollections
		/// </summary>
		/// <param name="hccCookie"></param>
		/// <returns></returns>
		private NameValueCollection ConvertToNVC(HttpCookieCollection hccCookie)
		{
			// A cookie with subkeys becomes "name.subkey" entries. For example, cookie "prefs"
			// holding a=1 and b=2 yields "prefs.a"="1" and "prefs.b"="2". Add keeps repeated keys
			// as extra values rather than overwriting them.
			NameValueCollection nvcReturn = new NameValueCollection();
			for (int i = 0; i < hccCookie.Keys.Count; i++)
			{
				if (hccCookie[i].ToString() == "System.Web.HttpCookie")
				{
					try
					{
						if (hccCookie[i].HasKeys)
						{
							for (int j = 0; j < hccCookie[i].Values.Count; j++)
							{
								nvcReturn.Add(hccCookie.Keys[i].ToString() + "." + hccCookie[i].Values.Keys[j], hccCookie[i].Values[j].ToString());
							}
						}
						else
						{
							nvcReturn.Add(hccCookie.Keys[i].ToString(), hccCookie[i].Value.ToString());
						}
					}
					catch { }
				}
				else
				{
					nvcReturn.Add(hccCookie.Keys[i].ToString(), hccCookie[i].ToString());
				}
			}
			return nvcReturn;
		}
		private string TransformXsltPackage(string XML, string DisplayXslt)
		{
			// Delegates to EkFunctions.XSLTransform with fixed option arguments.
			return EkFunctions.XSLTransform(XML, DisplayXslt, false, false, null, true, null);
		}
		#endregion
	}
}
