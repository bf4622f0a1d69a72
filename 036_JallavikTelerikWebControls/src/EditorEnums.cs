namespace Jallavik.Telerik.WebControls
{
	/// <summary>
	/// How the editor cleans content pasted from Word: not at all, all Word formatting, or Word
	/// formatting while keeping the styles (removing the classes) or the classes (removing the
	/// styles).
	/// </summary>
	public enum EditorStripFormattingOptions
	{
		None,
		MSWord,
		MSWordNonCssRemoveClasses,
		MSWordNonCssRemoveStyles
	}

	/// <summary>
	/// Where the toolbars go: drawn in the editor's docking zones (Default), or handed to the
	/// client script in a hidden container, which shows them floating over the editor.
	/// </summary>
	public enum EditorToolbarMode
	{
		Default,
		Floating
	}

	/// <summary>
	/// The kinds of file the editor's browser dialogs manage.
	/// </summary>
	public enum EditorFileTypes
	{
		Document,
		Flash,
		Media
	}
}
