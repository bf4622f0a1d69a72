/*
 * Writes a rich-text editor control's markup to an HtmlTextWriter, choosing among read-only
 * content, a click-to-edit image, a plain textarea fallback with inline script, and a full editor
 * layout. Render opens a wrapper div and hands off to RenderConditional, which tests permission,
 * Editable, then the textarea and browser flags in that order. The full layout is built as a tree
 * of server-side HtmlTable controls (docking zones, content area, button row, module zone) and
 * then rendered in one call. In non-default toolbar mode, toolbars go into a hidden div that is
 * created before the table is built and rendered just ahead of it. Localized labels are fetched
 * lazily and cached.
 */
using System;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Jallavik.Cms.API;

namespace Jallavik.Telerik.WebControls
{
	internal class RadEditorRenderer
	{
		/// <summary>
		/// Every method reads editor settings from here. Nothing checks it for null, so the
		/// constructor's caller must supply a live control.
		/// </summary>
		private RadEditor							_editor;
		/// <summary>
		/// Stays null until Localization is first read, which then caches the editor's builder
		/// here.
		/// </summary>
		private RadEditorUtils.LocalizationBuilder	_localization;
		private HtmlTextWriter						_output;
		/// <summary>
		/// Null until CreateToolbarContainer runs. The ToolbarContainer getter throws while it is
		/// null.
		/// </summary>
		private HtmlGenericControl					_toolbarContainer;

		/// <summary>
		/// Only stores its arguments. Nothing is written until Render is called.
		/// </summary>
		public RadEditorRenderer(RadEditor editor, HtmlTextWriter output)
		{
			_editor = editor;
			_output = output;
		}

		public void Render()
		{
			// Attributes queued on an HtmlTextWriter are emitted on the next RenderBeginTag.
			// Attributes queued by the next call and the id below therefore land on the wrapper
			// div, so these calls must stay before RenderBeginTag.
			_editor.CheckRadControlsExistance();
			_editor.AddEditorAttributesToRender(_output);
			_output.AddAttribute(HtmlTextWriterAttribute.Id, _editor.ClientID + "_wrapper");
			_output.RenderBeginTag(HtmlTextWriterTag.Div);
			_editor.RenderVersionStamp(_output);
			
			RenderConditional();

			_output.RenderEndTag();
		}

		/// <summary>
		/// Branches in this order: without permission only the content div is shown; with
		/// permission but not Editable, the click-to-edit view is shown; when editable and textarea
		/// mode is forced or the browser is unsupported, a plain textarea is used; otherwise the
		/// full editor is built. Only the two editable branches receive the postback error message.
		/// </summary>
		private void RenderConditional()
		{
			// ASP.NET throws here when the editor is not placed inside a server-side form, before
			// any branch writes markup.
			_editor.Page.VerifyRenderingInServerForm(_editor);

			if (!_editor.HasPermission)
			{
				RenderNonEditableContent();
			}
			else
			{
				if (!_editor.Editable)
				{
					RenderNonEditable();
				}
				else
				{
					if (_editor.RenderAsTextArea || !_editor.IsSupportedBrowser)
					{
						RenderAsTextArea(_editor.GetPostbackErrorMessage());
					}
					else
					{
						RenderEditable(_editor.GetPostbackErrorMessage());
					}
				}
			}
		}

		/// <summary>
		/// Read-only view that posts back with the argument "RadEditorEdit" when its image is
		/// clicked.
		/// </summary>
		private void RenderNonEditable()
		{
			// The hidden textarea is named UniqueID, so the current HTML still posts back under
			// the control's name while it is read-only. Design mode skips it.
			if(!_editor.IsDesignMode)
			{
                _output.AddAttribute(HtmlTextWriterAttribute.Id, "RadEContentHiddenTextarea" + _editor.ClientID);
                _output.AddAttribute(HtmlTextWriterAttribute.Name, _editor.UniqueID);
                _output.AddAttribute(HtmlTextWriterAttribute.Style, "display:none;");
                _output.RenderBeginTag(HtmlTextWriterTag.Textarea);
                _output.Write(RadEditorUtils.ContentEncoder.Encode(_editor.Html));
                _output.RenderEndTag();
            }
			
			_output.AddStyleAttribute("border", "1px solid white");
			_output.AddStyleAttribute("cursor", "hand");
			_output.AddAttribute(HtmlTextWriterAttribute.Src, _editor.GetImageUrl("img/editor.gif"));
			// On click, the inline script first insets the image border, then runs the postback
			// reference built by the editor.
			_output.AddAttribute(HtmlTextWriterAttribute.Onclick, "this.style.border = '1px inset';" + _editor.GetPostBackEventReference(_editor, "RadEditorEdit"));
            _output.RenderBeginTag(HtmlTextWriterTag.Img);
			_output.RenderEndTag();

			RenderNonEditableContent();
		}


		/// <summary>
		/// Html is written unencoded, so it renders as live markup inside a div whose id is the
		/// bare ClientID.
		/// </summary>
		private void RenderNonEditableContent()
		{
			_output.AddAttribute(HtmlTextWriterAttribute.Id, _editor.ClientID);
			_output.RenderBeginTag(HtmlTextWriterTag.Div);
			_output.Write(_editor.Html);
			_output.RenderEndTag();
		}


		/// <summary>
		/// errorMessageRow is written directly inside the table, so it must be table-row markup or
		/// empty.
		/// </summary>
		private void RenderAsTextArea(string errorMessageRow)
		{
			JS.RegisterJSInclude(_editor
                                , string.Format("{0}ControlUtils.js", _editor.ScriptsUrl)
                                , "RadEditorControlUtilsScript");

			_output.AddAttribute(HtmlTextWriterAttribute.Type, "text/javascript");

			_output.RenderBeginTag(HtmlTextWriterTag.Script);
			// The stylesheet is added on the client through a helper from the ControlUtils.js
			// script registered above, so that include must stay ahead of this block.
			_output.Write("TelerikNamespace.Utils.AddStyleSheet('{0}Editor.css', document);", _editor.SkinUrl);
			_output.RenderEndTag();

			_output.AddAttribute(HtmlTextWriterAttribute.Cellpadding, "0");
			_output.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "0");
			_output.RenderBeginTag(HtmlTextWriterTag.Table);

			_output.Write(errorMessageRow);

			// TextArea
			_output.RenderBeginTag(HtmlTextWriterTag.Tr);
			_output.RenderBeginTag(HtmlTextWriterTag.Td);
            // The client script below finds this element by this id. The posted value is read
            // under the name UniqueID.
            _output.AddAttribute(HtmlTextWriterAttribute.Id, "RadEContentTextarea" + _editor.ClientID);
			_output.AddAttribute(HtmlTextWriterAttribute.Name, _editor.UniqueID);
			_output.AddStyleAttribute(HtmlTextWriterStyle.Width, _editor.Width.ToString());
			_output.AddStyleAttribute(HtmlTextWriterStyle.Height, _editor.Height.ToString());
			_output.AddAttribute(HtmlTextWriterAttribute.Rows, "40");
			_output.AddAttribute(HtmlTextWriterAttribute.Cols, "80");
			_output.RenderBeginTag(HtmlTextWriterTag.Textarea);
            _output.Write(RadEditorUtils.ContentEncoder.Encode(_editor.Html));
            _output.RenderEndTag();
			_output.RenderEndTag();
			_output.RenderEndTag();
			// End TextArea

			// Buttons
			if (_editor.ShowSubmitCancelButtons)
			{
				_output.RenderBeginTag(HtmlTextWriterTag.Tr);
				_output.RenderBeginTag(HtmlTextWriterTag.Td);

				_output.AddAttribute(HtmlTextWriterAttribute.Id, "RadECancelButton" + _editor.ClientID);
				_output.AddAttribute(HtmlTextWriterAttribute.Class, "RadEButton");
				// Calls the per-control function defined in the script emitted after the table.
				// The ClientID suffix keeps several editors on one page apart.
				_output.AddAttribute(HtmlTextWriterAttribute.Onclick, string.Format("radEditorCancel_{0}()", _editor.ClientID));
				_output.AddAttribute(HtmlTextWriterAttribute.Value, "Cancel");
				_output.AddAttribute(HtmlTextWriterAttribute.Type, "button");
				_output.RenderBeginTag(HtmlTextWriterTag.Input);
				_output.RenderEndTag();

				_output.AddAttribute(HtmlTextWriterAttribute.Id, "RadEUpdateButton" + _editor.ClientID);
				_output.AddAttribute(HtmlTextWriterAttribute.Class, "RadEButton");
				_output.AddAttribute(HtmlTextWriterAttribute.Onclick, string.Format("radEditorSubmit_{0}()", _editor.ClientID));
				_output.AddAttribute(HtmlTextWriterAttribute.Value, "Update");
				_output.AddAttribute(HtmlTextWriterAttribute.Type, "button");
				_output.RenderBeginTag(HtmlTextWriterTag.Input);
				_output.RenderEndTag();

				_output.RenderEndTag();
				_output.RenderEndTag();
			}
			// End Buttons

			_output.RenderEndTag();

			// The inner braces are doubled because the block is a String.Format template. {0} is
			// ClientID, and {1} and {2} are the update and cancel click functions.
			_output.AddAttribute(HtmlTextWriterAttribute.Type, "text/javascript");
			_output.RenderBeginTag(HtmlTextWriterTag.Script);
			// radEditorEncode percent-encodes each listed character as its hex code, so '<' (code
			// 60, hex 3c) becomes %3c and "<b>" becomes "%3cb%3e". '%' is encoded first, so
			// existing percent signs become %25 before new escapes appear. Decoding runs the list
			// backwards, so %25 is restored last. The call with false decodes on page load, and
			// submit encodes before running the update function.
			_output.Write(
@"<!--
function radEditorEncode_{0}(toEncode)
{{
	var characters = new Array('%', '<', '>', '!', '""', '#', '$', '&', '\'', '(', ')', ',', ':', ';', '=', '?',
								'[', '\\', ']', '^', '`', '{{', '|', '}}', '~', '+');
	var contentArea = document.getElementById(""RadEContentTextarea{0}"");
	var theHtml = contentArea.value;
	if (toEncode)
	{{
		for (var i=0; i<characters.length; i++)
		{{
			theHtml = theHtml.replace(
				new RegExp('\\x' + characters[i].charCodeAt(0).toString(16), 'ig'),
						'%' + characters[i].charCodeAt(0).toString(16));
		}}
	}}
	else
	{{
		for (var i=characters.length - 1; i>=0; i-=1)
		{{
			theHtml = theHtml.replace(new RegExp('\%' + characters[i].charCodeAt(0).toString(16), 'ig'), characters[i]);
		}}
	}}
	contentArea.value = theHtml;
}}
radEditorEncode_{0}(false);
function radEditorSubmit_{0}()
{{
	radEditorEncode_{0}(true);
	eval('{1}');
}}
function radEditorCancel_{0}()
{{
	eval('{2}');
}}
//-->", _editor.ClientID, _editor.GetUpdateButtonOnClickFunction(), _editor.GetCancelButtonOnClickFunction());
			_output.RenderEndTag();
		}


		/// <summary>
		/// Snippets and the spell checker are output only at run time. Design mode gets the body
		/// alone.
		/// </summary>
		private void RenderEditable(string errorMessage)
		{
			this.RenderEditorBodyInternal(errorMessage);

			if (!_editor.IsDesignMode)
			{
				this.RenderSnippets();
				this.RenderRadSpell();
			}
		}

		/// <summary>
		/// Each snippet becomes a hidden, encoded textarea whose id ends in its list index. With
		/// ClientID "E1", the second snippet's id is "E1RadEditorSnippet1".
		/// </summary>
		private void RenderSnippets()
		{
			for(int i=0; i < _editor.Snippets.Count; i++)
			{
                _output.Write(
						"<textarea rows=\"40\" cols=\"80\" id=\"{0}RadEditorSnippet{1}\" style=\"display:none\">{2}</textarea>",
					    _editor.ClientID,
					    i,
                        RadEditorUtils.ContentEncoder.Encode(_editor.Snippets[i].Value));
			}
		}

		/// <summary>
		/// Renders the spell control only when the feature flag is on and an instance exists. Its
		/// properties are copied from the editor immediately before it renders.
		/// </summary>
		private void RenderRadSpell()
		{
			if (_editor._ajaxSpellCheckerEnabled)
			{
				if(_editor._ajaxSpell != null)
				{
					_editor.SetSpellProperties(_editor._ajaxSpell);
					_editor._ajaxSpell.RenderControl(_output);
				}
			}
		}

        /// <summary>
        /// Writes an empty hidden span with the id ClientID + "StyleSheetHolder".
        /// </summary>
        private void RenderStyleSheetHolder()
        {
            _output.AddAttribute(HtmlTextWriterAttribute.Style, "display:none");
            _output.AddAttribute(HtmlTextWriterAttribute.Id, _editor.ClientID + "StyleSheetHolder");
            _output.RenderBeginTag(HtmlTextWriterTag.Span);
            _output.RenderEndTag();
        }

        /// <summary>
        /// Links Editor.css and Controls.css from SkinUrl only in design mode with a non-empty
        /// Skin.
        /// </summary>
        private void RenderScriptCssApplier()
        {
            if (_editor.IsDesignMode && _editor.Skin != String.Empty)
            {
                RenderCssLink("Editor.css");
                RenderCssLink("Controls.css");
            }
        }

        private void RenderCssLink(string cssFile)
		{
			_output.AddAttribute("type", "text/css");
			_output.AddAttribute("rel", "stylesheet");
			_output.AddAttribute("href", _editor.SkinUrl + cssFile);
			_output.RenderBeginTag("link");
			_output.RenderEndTag();
		}

		/// <summary>
		/// A toolbar belongs to this zone when its DockingZoneId equals dockingZoneName. A toolbar
		/// with an empty DockingZoneId is placed in "Top".
		/// </summary>
		private void AddToolbarsToDockingZoneCell(string dockingZoneName, HtmlTableCell cell, bool verticalZone)
		{
            // Prevent the *non-design* toolbars from rendering in multiple *design* mode editors.
            if (!_editor.IsDesignMode && !_editor.EnableServerSideRendering) {
                // With this early return, the cell keeps whatever content its creator gave it.
                return;
            }

			foreach (RadEditorUtils.Toolbar toolbar in _editor.Toolbars)
			{
				if (toolbar.IsEnabled)
				{
					if (toolbar.DockingZoneId == dockingZoneName ||
						(dockingZoneName == "Top" && toolbar.DockingZoneId == string.Empty) )
					{
						if (_editor.ToolbarMode == EditorToolbarMode.Default)
						{
							// In default mode each matching toolbar becomes a table inside the
							// zone cell. verticalZone is passed so vertical zones can lay out
							// differently.
							ToolbarRenderer toolbarRenderer = new ToolbarRenderer(_editor, this.Localization, toolbar, verticalZone);
							HtmlTable toolbarTable = toolbarRenderer.CreateToolbarElement();
							if (!_editor.IsDesignMode)
							{
								if (_editor.Width.Type == UnitType.Percentage && _editor.EnableServerSideRendering)
								{
									// hide initially if the editor should be stretched after rendering...
									toolbarTable.Style["display"] = "none";
								}
							}
							cell.Controls.Add(toolbarTable);
						}
						else
						{
							// In other modes, toolbars skip the zone cell and go into the shared
							// hidden container. They are built only outside design mode and are
							// always treated as horizontal.
							if (!_editor.IsDesignMode)
							{
								ToolbarRenderer toolbarRenderer = new ToolbarRenderer(_editor, Localization, toolbar, false);
                                ToolbarContainer.Controls.Add(toolbarRenderer.CreateToolbarElement());
							}
						}
					}
				}
			}
			// A cell with no toolbars gets a non-breaking space so it still takes up layout space.
			if (cell.Controls.Count == 0)
			{
				cell.InnerHtml = "&nbsp;";
			}
		}

        /// <summary>
        /// In non-default mode, RenderEditorBodyInternal calls CreateToolbarContainer before
        /// building any docking zone. That order keeps this getter from throwing when toolbars are
        /// added.
        /// </summary>
        private HtmlGenericControl ToolbarContainer
        {
            get
            {
                if (_toolbarContainer == null)
                {
                    throw new ApplicationException("The toolbar container should be rendered before using this property!");
                }

                return _toolbarContainer;
            }
        }

		/// <summary>
		/// An empty string skips the matching setting. Each argument is read through .Length, so a
		/// null throws a NullReferenceException.
		/// </summary>
		private HtmlTable CreateHtmlTable(string id, string width, string height, string className)
		{
			HtmlTable table = new HtmlTable();
			table.CellPadding = 0;
			table.CellSpacing = 0;

			if (id.Length > 0)
			{
				table.ID = id;
			}

			if (width.Length > 0)
			{
				table.Style["width"] = width;
			}

			if (height.Length > 0)
			{
				table.Style["height"] = height;
			}

			if (className.Length > 0)
			{
                table.Attributes["class"] = className;
			}

			return table;
		}

		/// <summary>
		/// innerHtml may be null or empty and is then left unset. id and className must be
		/// non-null.
		/// </summary>
		private HtmlButton CreateHtmlButton(string id, string innerHtml, string className)
		{
			HtmlButton button = new HtmlButton();

			if (id.Length > 0)
			{
				button.ID = id;
			}

			if (className.Length > 0)
			{
				button.Attributes["class"] = className;
			}

			if (innerHtml != null && innerHtml.Length > 0)
			{
				button.InnerHtml = innerHtml;
			}

			return button;
		}

		/// <summary>
		/// Returns borderless img markup whose src comes from GetImageUrl. It is used as the inner
		/// HTML of the mode toggle buttons.
		/// </summary>
		private string GetButtonInnerImage(string imageUrl)
		{
			return String.Format("<img alt='' src='{0}' style='border:0px;' />", _editor.GetImageUrl(imageUrl));
		}

		/// <summary>
		/// Full-height vertical zone. The default &amp;nbsp; is set before the toolbars are added.
		/// The cell id is the zone name plus ClientID.
		/// </summary>
		private HtmlTableCell CreateVerticalDockingZoneCell(string name)
		{
			HtmlTableCell cell = new HtmlTableCell();
			cell.Style["height"] = "100%";
			cell.ID = name + _editor.ClientID;
			cell.VAlign = "top";
			cell.Attributes["class"] = "RadEVerticalDockingZone";
			cell.InnerHtml = "&nbsp;";

			this.AddToolbarsToDockingZoneCell(name, cell, true);

			return cell;
		}

		/// <summary>
		/// The cell id is the zone name plus ClientID, for example "Top" + ClientID. Toolbars are
		/// added as horizontal.
		/// </summary>
		private HtmlTableCell CreateHorizontalDockingZoneCell(string name)
		{
			HtmlTableCell cell = new HtmlTableCell();
			cell.ID = name + _editor.ClientID;
			cell.Attributes["class"] = "RadEDockingZone";
			cell.VAlign = "top";

			this.AddToolbarsToDockingZoneCell(name, cell, false);

			return cell;
		}

		private HtmlTableRow CreateHorizontalDockingZoneRow(string name)
		{
			HtmlTableRow row = new HtmlTableRow();
			// The row is emitted hidden. Its cell takes the editor's width.
			row.Style.Add("display", "none");
			
			HtmlTableCell cell = this.CreateHorizontalDockingZoneCell(name);
			cell.Style["width"] = _editor.Width.ToString();
			
			row.Cells.Add(cell);

			return row;
		}
		
		/// <summary>
		/// Creates the hidden div that holds toolbars in non-default mode. It must run before any
		/// docking zone is built.
		/// </summary>
		private void CreateToolbarContainer()
		{
			_toolbarContainer = new HtmlGenericControl("div");
			_toolbarContainer.Style["display"] = "none";
		}

		private void RenderEditorBodyInternal(string errorMessage)
		{
            this.RenderStyleSheetHolder();

			_output.Write(errorMessage);
			
			// The class combines the mode name. For EditorToolbarMode.Default the class is
			// "RadEWrapper RadEToolbarDefault".
			HtmlTable table = this.CreateHtmlTable(
				"RadEWrapper" + _editor.ClientID,
				_editor.Width.ToString(),
				_editor.Height.ToString(),
				"RadEWrapper RadEToolbar" + _editor.ToolbarMode.ToString());

			// Created before the top docking row below, because building that row may add toolbars
			// to the container.
			if (_editor.ToolbarMode != EditorToolbarMode.Default)
			{
				this.CreateToolbarContainer();
			}

			// Top docking zone
			table.Rows.Add(this.CreateHorizontalDockingZoneRow("Top"));

			// Content area
			HtmlTableRow middleRow = new HtmlTableRow();
			table.Rows.Add(middleRow);
			middleRow.Style["width"] = "100%";
			middleRow.Style["height"] = "100%";
			HtmlTableCell middleCell = new HtmlTableCell();
			middleRow.Cells.Add(middleCell);
			middleCell.ID = "RadEContentHolder" + _editor.ClientID;
			middleCell.Style["width"] = "100%";
			middleCell.Style["height"] = "100%";
			middleCell.Attributes["class"] = "RadEContentContainer";
			middleCell.VAlign = "top";

			// TextArea
			if (!_editor.IsDesignMode)
			{
				// Working textarea for HTML-mode editing, hidden at first. It posts under its own
				// id, separate from the hidden textarea below that carries the control's value.
				HtmlTextArea textArea = new HtmlTextArea();
				middleCell.Controls.Add(textArea);
				textArea.ID = "RadEContentTextarea" + _editor.ClientID;
				textArea.Style["width"] = "100%";
				textArea.Style["height"] = "100%";
				textArea.Style["display"] = "none";
				textArea.Rows = 40;
				textArea.Cols = 80;
				textArea.Attributes["class"] = "RadETextArea";
				// IE and NN6 do get the value of the client side control if it is named this way
				textArea.Name = "RadEContentTextarea" + _editor.ClientID;
			}
			// End TextArea

			// ContentDiv
			HtmlGenericControl contentDiv = new HtmlGenericControl("div");
			middleCell.Controls.Add(contentDiv);
			contentDiv.ID = "RadEContentDiv" + _editor.ClientID;
			contentDiv.Style["display"] = "none";
			contentDiv.Attributes["class"] = "RadEContent";
			// End ContentDiv

			// ContentIframe
			StringBuilder iFrame = new StringBuilder();
			iFrame.AppendLine();
			iFrame.AppendFormat("<iframe id=\"RadEContentIframe{0}\" name=\"RadEContentIframe{0}\"", _editor.ClientID);
			iFrame.Append(" class=\"RadEContentBordered\" marginheight=\"0\" marginwidth=\"0\"");
			iFrame.Append(" frameborder=\"0\" style=\"width:100%;height:100%\"");

			// tabindex is written only for positive values, so 0 and negative values are omitted.
			if (_editor.TabIndex > 0)
			{
				iFrame.AppendFormat(" tabindex=\"{0}\"", _editor.TabIndex);
			}

			// EscapeUriString escapes characters such as spaces ("a b.aspx" becomes "a%20b.aspx")
			// but leaves URI delimiters like '?' and '&' as they are.
			iFrame.AppendFormat(" src=\"{0}\"></iframe>", System.Uri.EscapeUriString(_editor.ContentIframeSrc));
			iFrame.AppendLine();
			middleCell.Controls.Add(new LiteralControl(iFrame.ToString()));
			// End ContentIframe

			// ViewDesignFrame
			if (_editor.IsDesignMode)
			{
				HtmlGenericControl designContent = new HtmlGenericControl("div");
				middleCell.Controls.Add(designContent);
				designContent.Attributes["class"] = "RadEContentBordered";
				designContent.Attributes["style"] = "width:100%;height:100%;border:0px solid red;";
				designContent.Attributes["frameborder"] = "0";
				// The design-time preview shows the raw Html directly instead of loading the
				// iframe.
				designContent.InnerHtml = _editor.Html;
			}
			// End ViewDesignFrame

			// Design/Html buttons, loading image, Bottom docking zone
			if (!_editor.IsDesignMode)
			{
				// This textarea is named UniqueID and holds the encoded HTML, so the postback
				// delivers the content under the control's name.
				middleCell.Controls.Add(new LiteralControl(string.Format("<textarea style='display:none' id='RadEContentHiddenTextarea{0}' name='{1}' rows='5' cols='50'>{2}</textarea>",
                    _editor.ClientID, _editor.UniqueID, RadEditorUtils.ContentEncoder.Encode(_editor.Html))));
			}

			// Despite its name, this is the third row, below the content. It holds the loading
			// image, the mode buttons, the bottom docking zone and the cancel and update buttons.
			HtmlTableRow topRow = new HtmlTableRow();
			table.Rows.Add(topRow);

			HtmlTableCell buttonsCell = new HtmlTableCell();
			topRow.Cells.Add(buttonsCell);
			buttonsCell.Attributes["class"] = "RadEDockingZone";
			buttonsCell.Style["width"] = _editor.Width.ToString();

			HtmlTable buttonsTable = this.CreateHtmlTable(String.Empty, "100%", String.Empty, String.Empty);
			buttonsCell.Controls.Add(buttonsTable);

			HtmlTableRow buttonsRow = new HtmlTableRow();
			buttonsTable.Rows.Add(buttonsRow);

			HtmlTableCell loadingCell = new HtmlTableCell();
			buttonsRow.Cells.Add(loadingCell);

			HtmlImage imgLoading = new HtmlImage();
			loadingCell.Controls.Add(imgLoading);
			imgLoading.Style["display"] = "none";
			imgLoading.Style["margin"] = "0px 2px 0px 2px";
			imgLoading.ID = "radEditorLoading" + _editor.ClientID;
			imgLoading.Alt = "Loading ...";
			imgLoading.Src = _editor.GetImageUrl("Img/loading.gif");
			// Controls with Visible set to false are not rendered at all, so design mode omits the
			// loading image.
			imgLoading.Visible = !_editor.IsDesignMode;

			// The Design button appears whenever either mode is enabled. Otherwise the whole row
			// is hidden, including the bottom zone and the cancel and update buttons in it.
			if(_editor.ShowHtmlMode || _editor.ShowPreviewMode)
			{
				HtmlTableCell designHtmlCell = new HtmlTableCell();
				buttonsRow.Cells.Add(designHtmlCell);
				designHtmlCell.Style["white-space"] = "nowrap";
				designHtmlCell.VAlign = "top";
				designHtmlCell.Controls.Add(this.CreateHtmlButton("RadEDesignButton" + _editor.ClientID, this.GetButtonInnerImage("Img/ButtonDesign.gif"), "RadEToggleButton"));
				if(_editor.ShowHtmlMode)
				{
					designHtmlCell.Controls.Add(this.CreateHtmlButton("RadEHtmlButton" + _editor.ClientID, this.GetButtonInnerImage("Img/ButtonHtml.gif"), "RadEToggleButton"));
				}
				if(_editor.ShowPreviewMode)
				{
					designHtmlCell.Controls.Add(this.CreateHtmlButton("RadEPreviewButton" + _editor.ClientID, this.GetButtonInnerImage("Buttons/EkDataEntry.gif"), "RadEToggleButton"));
				}
				
				HtmlImage statusImage = new HtmlImage();
				designHtmlCell.Controls.Add(statusImage);
				statusImage.ID = "ContentDesignerStatusMessage" + _editor.ClientID;
				statusImage.Attributes["class"] = "ContentDesignerStatusMessage";
				statusImage.Src = _editor.GetImageUrl("Img/about.gif");
				statusImage.Border = 0;
				// Used as both alt and title to describe a scripts-folder problem.
				statusImage.Alt = String.Format("JavaScript error or missing files in the scripts folder '{0}'.", _editor.ScriptsUrl);
				statusImage.Attributes["title"] = statusImage.Alt;
				statusImage.Visible = !_editor.IsDesignMode;
			}
			else
			{
				topRow.Style.Add("display", "none");
			}

			HtmlTableCell bottomCell = new HtmlTableCell();
			buttonsRow.Cells.Add(bottomCell);
			bottomCell.VAlign = "top";
			bottomCell.ID = "Bottom" + _editor.ClientID;
			bottomCell.Attributes["class"] = "RadEDockingZone";
			bottomCell.Style["width"] = "100%";
			// The bottom zone is filled before the indent span is appended, so the empty-cell
			// check inside AddToolbarsToDockingZoneCell counts only toolbars.
			this.AddToolbarsToDockingZoneCell("Bottom", bottomCell, false);

			HtmlGenericControl indentHtml = new HtmlGenericControl("span");
			bottomCell.Controls.Add(indentHtml);
			indentHtml.ID = "RadEIndentHtml" + _editor.ClientID;
			indentHtml.Style["font"] = "normal 11px Tahoma";
			indentHtml.Style["display"] = "none";
			indentHtml.InnerHtml = "<input type='checkbox'/>";
			indentHtml.Visible = !_editor.IsDesignMode;
			// End Design/Html buttons, loading image, Bottom docking zone

			// Cancel/Update buttons
			if (_editor.ShowSubmitCancelButtons)
			{
				HtmlTableCell cancelUpdateCell = new HtmlTableCell();
				buttonsRow.Cells.Add(cancelUpdateCell);
				cancelUpdateCell.Style["white-space"] = "nowrap";
				cancelUpdateCell.VAlign = "top";

				// Button labels come from the localization keys "CancelButton" and "UpdateButton".
				cancelUpdateCell.Controls.Add(this.CreateHtmlButton("RadECancelButton" + _editor.ClientID, Localization["CancelButton"], "RadEButton"));
				cancelUpdateCell.Controls.Add(this.CreateHtmlButton("RadEUpdateButton" + _editor.ClientID, Localization["UpdateButton"], "RadEButton"));
			}
			// End Cancel/Update buttons

			// Modules docking zone
			HtmlTableRow moduleRow = new HtmlTableRow();
			table.Rows.Add(moduleRow);
			// Placeholder zone for modules, hidden with a &nbsp; filler.
			moduleRow.Style.Add("display", "none");

			HtmlTableCell moduleCell = new HtmlTableCell();
			moduleRow.Cells.Add(moduleCell);
			moduleCell.ID = "Module" + _editor.ClientID;
			moduleCell.Style["width"] = _editor.Width.ToString();
			moduleCell.Attributes["class"] = "RadEDockingZone";
			moduleCell.InnerHtml = "&nbsp;";

			// The container exists only in non-default mode. It renders before the table, followed
			// by the design-time CSS links.
			if (_editor.ToolbarMode != EditorToolbarMode.Default)
			{
				this.ToolbarContainer.RenderControl(_output);
			}
			
			table.RenderControl(_output);

			this.RenderScriptCssApplier();
		}
		
		/// <summary>
		/// The first read asks the editor for a builder and caches it. If the editor returns null,
		/// the next read asks again.
		/// </summary>
		private RadEditorUtils.LocalizationBuilder Localization
		{
			get
			{
				if (_localization == null)
				{
					_localization = _editor.GetLocalizationBuilder();
				}

				return _localization;
			}
		}
	}
}
