/*
 * Holds static lists of editor script paths in four groups (main, docking, modules, dialogs), and
 * each group is exposed three ways: its original script list, its compressed script list and a
 * web-resourced list. Only the web-resourced lists are computed. On first read, each one is built
 * from its group's compressed list by GetWebResourcedFiles and cached in a static field, so later
 * reads return that same array. The original lists are never transformed here. Every property
 * hands back the static array itself, so a caller writing to an element changes what all later
 * callers see.
 */
using System;
using System.Web;
using System.Reflection;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	internal class RadEditorJavascriptFiles
	{
		#region Main files

		/// <summary>
		/// Starts null and stays null until MainFilesWebResourced is first read; the null check
		/// there is the only sign that the cache is not yet filled.
		/// </summary>
		private static string[] _mainFilesWebResourced = null;

		public static string[] MainFilesOriginalScripts
		{
			get
			{
				return _mainFilesOriginalScripts;
			}
		}

		public static string[] MainFilesCompressedScripts
		{
			get
			{
				return _mainFilesCompressedScripts;
			}
		}
		public static string[] MainFilesWebResourced
		{
			get
			{
				// The result comes from the compressed list, not the original one; for example
				// "Browser.js" stays "Browser.js" because it holds no slash.
				if (_mainFilesWebResourced == null)
				{
					_mainFilesWebResourced = GetWebResourcedFiles(_mainFilesCompressedScripts);
				}
				return _mainFilesWebResourced;
			}
		}

		#endregion // Main files

		#region Docking

		private static string[] _dockingFilesWebResourced = null;

		public static string[] DockingFilesOriginalScripts
		{
			get
			{
				return _dockingFilesOriginalScripts;
			}
		}

		public static string[] DockingFilesCompressedScripts
		{
			get
			{
				return _dockingFilesCompressedScripts;
			}
		}
		public static string[] DockingFilesWebResourced
		{
			get
			{
				if (_dockingFilesWebResourced == null)
				{
					// For example "Docking/RadEditorDocking.js" becomes
					// "Docking.RadEditorDocking.js".
					_dockingFilesWebResourced = GetWebResourcedFiles(_dockingFilesCompressedScripts);
				}
				return _dockingFilesWebResourced;
			}
		}

		#endregion // Docking

		#region Modules

		private static string[] _moduleFilesWebResourced = null;

		public static string[] ModuleFilesOriginalScripts
		{
			get
			{
				return _moduleFilesOriginalScripts;
			}
		}

		public static string[] ModuleFilesCompressedScripts
		{
			get
			{
				return _moduleFilesCompressedScripts;
			}
		}
		public static string[] ModuleFilesWebResourced
		{
			get
			{
				if (_moduleFilesWebResourced == null)
				{
					_moduleFilesWebResourced = GetWebResourcedFiles(_moduleFilesCompressedScripts);
				}
				return _moduleFilesWebResourced;
			}
		}

		#endregion // Modules

		#region Dialogs

		private static string[] _dialogFilesWebResourced = null;
		
		public static string[] DialogFilesOriginalScripts
		{
			get
			{
				return _dialogFilesOriginalScripts;
			}
		}

		public static string[] DialogFilesCompressedScripts
		{
			get
			{
				return _dialogFilesCompressedScripts;
			}
		}
		public static string[] DialogFilesWebResourced
		{
			get
			{
				if (_dialogFilesWebResourced == null)
				{
					// For the dialog group this yields "Browser.js", "Screen.js" and
					// "Controls.Controls.js", in the same order as the compressed list.
					_dialogFilesWebResourced = GetWebResourcedFiles(_dialogFilesCompressedScripts);
				}
				return _dialogFilesWebResourced;
			}
		}

		#endregion // Dialogs

		#region Utility methods

		/// <summary>
		/// Maps each path through GetWebResourcedFile into a new array of equal length, keeping the
		/// order; an empty input gives an empty array, and a null input throws when Length is read.
		/// </summary>
		private static string[] GetWebResourcedFiles(string[] originalFiles)
		{
			string[] webResoucedFiles = new string[originalFiles.Length];
			for(int i = 0; i < originalFiles.Length; i++)
			{
				webResoucedFiles[i] = GetWebResourcedFile(originalFiles[i]);
			}
			return webResoucedFiles;
		}

		/// <summary>
		/// Every forward slash becomes a dot, so "Commands/radEditor_CommandBase.js" becomes
		/// "Commands.radEditor_CommandBase.js"; the extension and any backslash are left as they
		/// are.
		/// </summary>
		private static string GetWebResourcedFile(string originalFile)
		{
			return originalFile.Replace("/", ".");
		}

		#endregion // Utility methods

		#region Editor files

		/// <summary>
		/// Paths are relative, use forward slashes for subfolders and keep the order in which they
		/// are listed; the property returns them unchanged.
		/// </summary>
		static string[] _mainFilesOriginalScripts = 
			new string[]
			{
				"0radEditor_Constants.js",
				"1radEditorUtils.js",
				"2radEditor.js",
				"3RadEditorToolbarWrapper.js",
				"Browser.js",
				"ControlUtils.js",
				"radEditor_CommandsManager.js",
				"radEditor_ContextMenu.js",
				"radEditor_CssServer.js",
				"radEditor_EventsManager.js",
				"radEditor_FiltersManager.js",
				"radEditor_KeyboardManager.js",
				"radEditor_Popup.js",
				"radEditor_RestorePoint.js",
				"radEditor_Selection.js",
				"radEditor_ServerRenderingInitializer.js",
				"radEditor_Toolbar.js",
				"radEditor_ToolbarFlavors.js",
				"Screen.js",
				"RadWindow.js",
				"Commands/radEditor_CommandBase.js",
				"Commands/radEditor_BrowserCommand.js",
				"Commands/radEditor_DeleteCommand.js",
				"Commands/radEditor_FormatBlockCommand.js",
				"Commands/radEditor_FormatObjectCommand.js",
				"Commands/radEditor_PasteHtmlCommand.js",
				"Commands/radEditor_SetAttributeCommand.js",
				"Commands/radEditor_SetStyleRuleCommand.js",
				"Commands/radEditor_StyleCommand.js",
				"Commands/radEditor_TableCommands.js",
				"Commands/radEditor_TextTypeCommand.js",
				"Commands/u_radEditor__ListOfCommands.js",
				"Commands/u1_radEditor__ListOfCommands.js",
				"Tools/radEditor_AjaxSpellCheck.js",
				"Tools/radEditor_BaseTool.js",
				"Tools/radEditor_ButtonComboBox.js",
				"Tools/radEditor_ColorPicker.js",
				"Tools/radEditor_ComboBox.js",
				"Tools/radEditor_ComboBoxBase.js",
				"Tools/radEditor_CssCombo.js",
				"Tools/radEditor_InsertTableCombo.js",
				"Tools/radEditor_LinkCombo.js",
				"Tools/radEditor_ModuleManagerCombo.js",
				"Tools/radEditor_UndoRedoCombo.js"
			};

		#endregion // Editor files

		/// <summary>
		/// The main web-resourced names are built from this list, so renaming an entry here changes
		/// MainFilesWebResourced as well.
		/// </summary>
		static string[] _mainFilesCompressedScripts = 
			new string[]
			{
				"Browser.js",
				"ControlUtils.js",
				"RadEditor.js",
				"RadWindow.js",
				"Screen.js"
			};

		#region Docking files

		/// <summary>
		/// Every entry sits under the Docking folder; DockingFilesOriginalScripts returns this
		/// array as it is.
		/// </summary>
		static string[] _dockingFilesOriginalScripts = 
			new string[]
			{
				"Docking/DockingBase.js",
				"Docking/DockingObject.js",
				"Docking/DockingUtils.js",
				"Docking/DockingZone.js",
				"Docking/EditorSerialize.js",
				"Docking/MoveableObject.js",
				"Docking/ResizableObject.js"
			};
		#endregion // Docking files

		/// <summary>
		/// There is a single entry, so DockingFilesWebResourced holds exactly one name.
		/// </summary>
		static string[] _dockingFilesCompressedScripts = 
			new string[]
			{
				"Docking/RadEditorDocking.js"
			};

		#region Module files

		private static string[] _moduleFilesOriginalScripts = 
			new string[]
			{
				"Modules/radEditor_ModuleBase.js",
				"Modules/radEditor_ModuleManager.js",
				"Modules/radEditor_RadAlignmentSelector.js",
				"Modules/RadEditorDomInspector.js",
				"Modules/RadEditorHtmlInspector.js",
				"Modules/RadEditorNodeInspector.js",
				"Modules/RadEditorStatistics.js",
				"Modules/RadEditorXhtmlValidator.js"
			};

		#endregion // Module files

		/// <summary>
		/// Source for ModuleFilesWebResourced; its slash becomes a dot there.
		/// </summary>
		static string[] _moduleFilesCompressedScripts = 
			new string[]
			{
				"Modules/0RadEditorModules.js"
			};

		#region Dialogs files

		/// <summary>
		/// Holds both a top-level "Browser.js" and "Controls/Browser.js"; the two entries differ
		/// only by the folder prefix.
		/// </summary>
		static string[] _dialogFilesOriginalScripts = 
			new string[]
			{
				"Browser.js",
				"Controls/AccessibleTable.js",
				"Controls/AlignmentSelector.js",
				"Controls/Browser.js",
				"Controls/BrowserDialogBase.js",
				"Controls/CellPropertiesControl.js",
				"Controls/ColorPicker.js",
				"Controls/Common.js",
				"Controls/CssClassSelector.js",
				"Controls/DocumentManager.js",
				"Controls/DocumentPreviewer.js",
				"Controls/DomEventsMixin.js",
				"Controls/DropDownMenu.js",
				"Controls/FileBrowser.js",
				"Controls/FileBrowserItem.js",
				"Controls/FindAndReplaceControl.js",
				"Controls/FlashPreviewer.js",
				"Controls/FormatCodeBlock.js",
				"Controls/ImageDialogCaller.js",
				"Controls/ImageInfoControl.js",
				"Controls/ImageMapDialog.js",
				"Controls/JallavikImageModificationTool.js",
				"Controls/ImageMapEditor.js",
				"Controls/ImagePreviewer.js",
				"Controls/ImagePropertiesControl.js",
				"Controls/SvgPropertiesControl.js",
				"Controls/LinkManager.js",
				"Controls/MediaPreviewer.js",
				"Controls/PreviewerBase.js",
				"Controls/PropertyTextBox.js",
				"Controls/Spinbox.js",
				"Controls/StyleBuilder.js",
				"Controls/StyleBuilderCaller.js",
				"Controls/TabControl.js",
				"Controls/TableBorderControl.js",
				"Controls/TableDesignControl.js",
				"Controls/TablePreviewControl.js",
				"Controls/TablePropertiesControl.js",
				"Controls/TableWizard.js",
				"Controls/TemplateManager.js",
				"Controls/TemplatePreviewer.js",
				"Controls/ThumbLinkOptionSetter.js",
				"Controls/ThumbnailCreator.js"
			};

		#endregion // Dialogs files

		/// <summary>
		/// Mixes top-level files with one file in the Controls folder; only that last one changes
		/// when web-resourced names are built.
		/// </summary>
		static string[] _dialogFilesCompressedScripts = 
			new string[]
			{
				"Browser.js",
				"Screen.js",
				"Controls/Controls.js"
			};
	}
}
