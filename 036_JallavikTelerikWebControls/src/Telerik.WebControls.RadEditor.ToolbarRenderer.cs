/*
 * Turns one editor toolbar definition into an HtmlTable of tool cells and writes it out.
 * CreateToolbarElement walks the tools, skips disabled ones, and asks GetCurrentRow where each
 * cell goes: a new row per tool when vertical, or the last row when horizontal. Ribbon toolbars
 * are forced horizontal, drop tools of Type "s", and wrap into a second row after half the non-"s"
 * tools. Each cell is built by tool kind, and per-command switches on the lowercased CommandName
 * choose the arrow image, width, CSS class and icon. The constructor's renderVertical value can be
 * overwritten during CreateToolbarElement, and later calls on the same instance see the changed
 * value.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Jallavik.Telerik.WebControls
{
	internal class ToolbarRenderer
	{
		#region Fields
		private RadEditor _editor;
		private Jallavik.Telerik.WebControls.RadEditorUtils.LocalizationBuilder _localization;
		private Jallavik.Telerik.WebControls.RadEditorUtils.Toolbar _toolbar;
		private bool _renderVertical;
		#endregion

		#region Constructor
		public ToolbarRenderer(RadEditor editor, Jallavik.Telerik.WebControls.RadEditorUtils.LocalizationBuilder localization, Jallavik.Telerik.WebControls.RadEditorUtils.Toolbar toolbar, bool renderVertical)
		{
			_editor = editor;
			_localization = localization;
			_toolbar = toolbar;
			_renderVertical = renderVertical;
		}


		#endregion

		#region Public Methods
		public void Render(HtmlTextWriter writer)
		{
			this.CreateToolbarElement().RenderControl(writer);
		}


		/// <summary>
		/// Counts the tools whose Type is not "s" (any case), including disabled ones, and halves
		/// the count rounding up; e.g. 7 such tools give 4, 6 give 3.
		/// </summary>
		private int GetRibbonToolbarLength(Jallavik.Telerik.WebControls.RadEditorUtils.ToolCollection tools) 
		{
			double  re = 0;
			for(int i=0;i<tools.Count;i++) 
			{
				if (tools[i].Type.ToLower() !="s") 
				{
					re++;
				}
			}
			re = Math.Ceiling(re/2);
			return (int)re;
		}

		public HtmlTable CreateToolbarElement()
		{
			HtmlTable  tbl = this.CreateTable();
			tbl.ID = _toolbar.Id;
			tbl.Attributes["class"] = _renderVertical? "RadEToolbarVertical" : "RadEToolbar";
			if (_editor.IsIe)
			{
				tbl.Style["display"] = "inline";
			} 
			else
			{
				tbl.Style["float"] = "left";				
			}
			if (_toolbar.IsRibbon)
			{
				// Ribbon toolbars always lay out horizontally; this overwrites the stored
				// orientation, so GetCurrentRow appends to the last row from here on, and so does
				// any later call on this instance.
				_renderVertical = false;
			}
			// toolCount below counts only enabled, non-"s" tools, while toolbarLength counted
			// disabled tools too. So with disabled tools the break can come later than half the
			// visible tools, or never come at all.
			int  toolbarLength = GetRibbonToolbarLength(_toolbar.Tools);
			int  toolCount = 0;
			HtmlTableRow  currentRow = null;
			foreach(Jallavik.Telerik.WebControls.RadEditorUtils.Tool  tool in _toolbar.Tools) 
			{				
				if (!tool.IsEnabled) continue;
				if (_toolbar.IsRibbon && tool.Type.ToLower() =="s") continue;
				toolCount++;
				currentRow = this.GetCurrentRow(tbl);
				currentRow.Cells.Add(this.CreateToolCell(tool));
				// With 7 enabled tools, tools 1–4 fill the first row. A new row is then added, and
				// because the layout is horizontal, GetCurrentRow puts tools 5–7 in it. If the
				// break falls on the last tool, the table ends with an empty row.
				if (_toolbar.IsRibbon && toolCount == toolbarLength)
				{
					currentRow = new HtmlTableRow();
					tbl.Rows.Add(currentRow);
				}
			}
			return tbl;
		}

		private HtmlTableRow GetCurrentRow(HtmlTable table)
		{
			HtmlTableRow  re;
			// Vertical layout gives every tool its own row. Horizontal layout reuses the last row
			// and creates it only on the first call, when the table has no rows yet.
			if (_renderVertical || table.Rows.Count == 0)
			{
				re = new HtmlTableRow();
				table.Rows.Add(re);
			}
			else
			{
				re = table.Rows[table.Rows.Count-1];
			}
			return re;
		}

		private HtmlTableCell CreateToolCell(Jallavik.Telerik.WebControls.RadEditorUtils.Tool tool)
		{
			HtmlTableCell  re = new HtmlTableCell();
			// ToolbarDropDownBase is passed where a ToolbarButton is expected, so dropdowns are
			// also buttons. They must therefore be tested before the ToolbarButton branch, or they
			// would be rendered as plain buttons.
			if (tool is Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarSeparator)
			{
				re.Attributes["class"] = _renderVertical ? "RadESeparatorHorizontal" : "RadESeparator";
			}
			else if (tool is Jallavik.Telerik.WebControls.RadEditorUtils.CustomTool)
			{
				HtmlGenericControl  span = new HtmlGenericControl("span");
				span.InnerHtml = "CUSTOM:"+ tool.CommandName;
				re.Controls.Add(span);
			}
			else if (tool is Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarDropDownBase)
			{
				re.Controls.Add(CreateToolButtonDropdown(tool as Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarDropDownBase)); 
			}
			else if (tool is Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton)
			{
				re.Controls.Add(this.CreateToolButtonElement(tool as Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton));  
			}
			else 
			{
				HtmlGenericControl  span = new HtmlGenericControl("span");
				span.InnerHtml = "UNKNOWN:"+ tool.CommandName;
				re.Controls.Add(span);
			}
			return re;
		}

		private HtmlControl CreateToolButtonElement(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			HtmlControl  re = this.CreateToolButton(tool);
			re.Attributes["title"] = GetTooltip(tool);
			return re;
		}

		private string GetTitle(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			// Uses the localized string for the command when the lookup gives one, and otherwise
			// falls back to the raw CommandName.
			if (_localization[tool.CommandName] == null)
			{
				return tool.CommandName;
			}
			return _localization[tool.CommandName];
		}

		private string GetTooltip(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			// E.g. title "Bold" with Shortcut "CTRL+B" gives "Bold (CTRL+B)"; an empty Shortcut
			// leaves just "Bold".
			return this.GetTitle(tool) + (tool.Shortcut == string.Empty ? string.Empty : " (" + tool.Shortcut + ")");
		}
		#endregion

		#region Private Methods

		private HtmlControl CreateToolButton(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			string  title = this.GetTitle(tool);
			// With text shown, the button becomes a nested table with an optional icon cell first.
			// TextPosition Bottom moves the text into a second row below the icon; any other
			// position keeps it in the same row. Without text, the bare icon image is returned.
			if (tool.ShowText && title != null)
			{
				HtmlTable  tbl = this.CreateTable();
				HtmlTableRow  row = new HtmlTableRow();
				tbl.Rows.Add(row);
				if (this.MustShowIcon(tool))
				{
					row.Cells.Add(this.CreateToolIconCell(tool));
				}
				if (tool.TextPosition == Jallavik.Telerik.WebControls.RadEditorUtils.ToolsTextPosition.Bottom)
				{
					row = new HtmlTableRow();
					tbl.Rows.Add(row);
				}
				row.Cells.Add(this.CreateButtonTextCell(tool, title));
				
				return tbl;
			}
			else
			{
				return this.CreateToolIcon(tool);
			}
		}

		private HtmlControl CreateToolButtonDropdown(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarDropDownBase tool)
		{
			int  toolWidth = GetToolWidth(tool);
			bool mustShowIcon = MustShowIcon(tool);
			HtmlTable  tbl = null;
			// With an icon, the dropdown is a plain table holding the button element. Without one,
			// a ToolbarTable carrying the width is used, with fixed layout, so the title div can
			// be clipped.
			if (mustShowIcon) 
			{
				tbl = this.CreateTable();
			}
			else 
			{
				tbl = this.CreateSpecialTable(toolWidth);

				tbl.Style["table-layout"] = "fixed";
			}
			string   toolClass = GetToolClassName(tool);
			if (toolClass.Length > 0) 
			{
				tbl.Attributes["class"] = toolClass;
			}
			tbl.Attributes["title"] = GetTitle(tool);
			
			HtmlTableRow  row = new HtmlTableRow();
			tbl.Rows.Add(row);
			HtmlTableCell  td = new HtmlTableCell();
			row.Cells.Add(td);
			if (mustShowIcon)
			{
				td.Controls.Add(this.CreateToolButtonElement(tool));
			}
			else
			{
				HtmlGenericControl  div = new HtmlGenericControl("div");
				td.Controls.Add(div);
				// The title div does not wrap and hides any overflow. Its width is set only for a
				// positive toolWidth; e.g. "fontname" gets 80px, while commands that map to 0 get
				// no width.
				div.InnerHtml = GetTitle(tool) == null ? tool.CommandName :  GetTitle(tool) ;
				div.Style["white-space"] = "nowrap";
				div.Style["overflow"] = "hidden";
				if(toolWidth > 0)
				{
					div.Style["width"] =   toolWidth.ToString() + "px";
					
				}
			}

			// GetToolArrow is empty only for spellcheck or ajaxspellcheck when the editor is not a
			// multi-language spell checker. Every other dropdown gets an arrow cell.
			if (GetToolArrow(tool) != string.Empty)
			{
				td = new HtmlTableCell();
				row.Cells.Add(td);
				td.Controls.Add(this.CreateArrow(tool));
			}
			return tbl;
		}
		#region Private Methods

		private bool MustShowIcon(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			string  src = GetToolIcon(tool);
			// True when ShowIcon is set or GetToolIcon yields a URL. GetToolIcon returns the
			// tool's IconUrl only for the icon-style commands, so a "fontname" tool with ShowIcon
			// false is drawn as a text box.
			return tool.ShowIcon || src != string.Empty;
		}

		private HtmlImage CreateArrow(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			HtmlImage  re = new HtmlImage();
			re.Src = this.GetToolArrow(tool);
			re.Alt = this.GetTooltip(tool);
			re.Style["border"] = "0";
			return re;
		}

		private string GetToolArrow(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			// Lowercasing makes the match case-insensitive. There are three outcomes: the dropdown
			// arrow for text-box commands and unknown commands, the icon arrow for icon commands,
			// and none for spell checking without multiple languages.
			switch (tool.CommandName.ToLower())
			{
				case "zoom":
				case "insertcustomlink":
				case "formatblock":
				case "fontsize":
				case "fontname":
				case "realfontsize":
				case "applyclass":
					return this._editor.GetImageUrl("buttons/arrowDropdown.gif");
				case "spellcheck":
				case "ajaxspellcheck":
					if (!_editor.IsMultiLanguageSpellChecker) return string.Empty;
					else return this._editor.GetImageUrl("buttons/arrowIcon.gif");
				case "undo" :
				case "redo" :
				case "formatstripper" :
				case "modulemanager":
				case "insertsnippet":
				case "insertformelement" :
				case "inserttable" :
				case "forecolor" :
				case "backcolor" : 
				case "insertsymbol" :
					return this._editor.GetImageUrl("buttons/arrowIcon.gif");					
				default :
					return this._editor.GetImageUrl("buttons/arrowDropdown.gif");
			}		
		}

		private int GetToolWidth(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			// Widths are in pixels and 0 means no width is applied to the title div. An unlisted
			// command gets 0 when it has its own IconUrl and 80 otherwise.
			switch (tool.CommandName.ToLower())
			{
				case "undo" :
				case "redo" :
				case "formatstripper" :
				case "modulemanager":
				case "insertsnippet":
				case "insertformelement" :
				case "inserttable" :
				case "forecolor" :
				case "backcolor" : 
				case "spellcheck" :
				case "ajaxspellcheck" :	
					return 0;
				case "fontsize" :
					return 21;
				case "insertcustomlink" :
				case "formatblock" :
				case "fontname":
				case "applyclass":
					return 80;
				case "zoom" :
				case "realfontsize" :
				case "insertsymbol" :
					return 40;
				default:
					if(tool.IconUrl != string.Empty)
					{
						return 0;
					}		
					else
					{
						return 80;
					}
			}
		}
		private string GetToolClassName(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			// Text-box commands get "RadEDropDownOff" and everything else gets "RadEToolLong". The
			// exception is spell checking without multiple languages, which gets no class; the
			// empty result makes the caller skip setting the attribute.
			switch (tool.CommandName.ToLower())
			{
				case "undo" :
				case "redo" :
				case "formatstripper" :
				case "modulemanager" :
				case "insertsnippet" :
				case "insertformelement" :
				case "inserttable" :
				case "backcolor" : 
				case "forecolor" :
				case "insertsymbol" :
					return "RadEToolLong";
				case "spellcheck" :
				case "ajaxspellcheck" :
					if (!_editor.IsMultiLanguageSpellChecker)
					{
						return string.Empty;
					}
					return "RadEToolLong";
				case "zoom" :
				case "fontsize" :
				case "insertcustomlink" :
				case "fontname":
				case "realfontsize" :
				case "applyclass" :
				case "formatblock" :
					return "RadEDropDownOff";				
				default:
					return "RadEToolLong";				
			}		
		}
		private string GetToolIcon(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			// Only icon-style commands report their IconUrl, which may itself be empty. Text-box
			// and unknown commands always report an empty string.
			switch (tool.CommandName.ToLower())
			{
				case "zoom" :
				case "insertcustomlink" :
				case "formatblock" :
				case "realfontsize" :
				case "fontsize" :
				case "fontname" :
				case "applyclass" :
					return string.Empty;
				case "undo" :
				case "redo" :
				case "formatstripper" :
				case "modulemanager":
				case "insertsnippet" :
				case "insertformelement" :
				case "inserttable" :
				case "forecolor" :
				case "backcolor" :
				case "insertsymbol" :
				case "spellcheck" :
				case "ajaxspellcheck" :
					return tool.IconUrl;
				default:
					return string.Empty;
			}
		}
	
		private void Dummy(Jallavik.Telerik.WebControls.RadEditorUtils.Tool tool)
		{
			string  commandName = tool.CommandName.ToLower();
			switch (commandName)
			{
				case "undo" :
					break;
				case "redo" :
					break;
				case "formatstripper" :
					break;
				case "modulemanager":
					break;
				case "insertsnippet" :
					break;
				case "insertformelement" :
					break;
				case "zoom" :
					break;
				case "insertcustomlink" :
					break;
				case "inserttable" :
					break;
				case "formatblock" :
					break;
				case "forecolor" :
					break;
				case "backcolor" :
					break;
				case "fontsize" :
					break;
				case "fontname" :
					break;
				case "realfontsize" :
					break;
				case "insertsymbol" :
					break;
				case "applyclass" :
					break;
				case "spellcheck" :
					break;
				case "ajaxspellcheck" :
					break;
			}
		}

		#endregion

		#region Private Methods

		private HtmlTableCell CreateButtonTextCell(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool, string title)
		{
			HtmlTableCell  re = new HtmlTableCell();
			// The text cell takes the full remaining width without wrapping, and is centered
			// unless the text sits to the right of the icon.
			re.Style["width"] = "100%";
			re.Style["white-space"] = "nowrap";
			re.Attributes["class"] = "RadEToolText";
			re.InnerHtml = title;
			if (tool.TextPosition != Jallavik.Telerik.WebControls.RadEditorUtils.ToolsTextPosition.Right)
			{
				re.Align = "center";
			}
			return re;
		}

		private HtmlTableCell CreateToolIconCell(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			HtmlTableCell  re = new HtmlTableCell();
			re.Align = "center";
			re.Controls.Add(this.CreateToolIcon(tool));
			return re;
		}

		private HtmlImage CreateToolIcon(Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarButton tool)
		{
			HtmlImage  img = new HtmlImage();
			string iconSrc = GetToolIcon(tool);
			// With no IconUrl, the image comes from the command name with its case kept; e.g.
			// "Bold" maps to GetImageUrl("buttons/Bold.gif"). Otherwise the tool's own URL is
			// passed through FixPath.
			string  src = tool.IconUrl == string.Empty ? _editor.GetImageUrl("buttons/" + tool.CommandName + ".gif") : _editor.FixPath(tool.IconUrl);
			img.Src = src;
			img.Alt = this.GetTooltip(tool);
			return img;
		}

		

		private HtmlTable CreateTable()
		{
			// Zero spacing, padding and border make tool tables sit flush inside their cells.
			HtmlTable  tbl = new HtmlTable();
			tbl.CellSpacing = 0;
			tbl.CellPadding = 0;
			tbl.Border = 0;
			tbl.Style["cursor"] = "default";
			return tbl;
		}

		private HtmlTable CreateSpecialTable(int width)
		{
			// The cast below always succeeds because tbl is created here as a ToolbarTable, which
			// carries the tool width alongside the usual table settings.
			HtmlTable  tbl = new Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarTable();
			tbl.CellSpacing = 0;
			tbl.CellPadding = 0;
			tbl.Border = 0;
			((Jallavik.Telerik.WebControls.RadEditorUtils.ToolbarTable)tbl).ToolWidth = width;
			tbl.Style["cursor"] = "default";
			return tbl;
		}
		#endregion

		#endregion
	}
}
