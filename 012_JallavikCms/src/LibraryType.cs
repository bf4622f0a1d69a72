namespace Jallavik.Cms
{
	#region LibraryType

    /// <summary>
    /// Indicates whether a <see cref="Jallavik.Cms.LibraryData"/> instance is an image, file, hyperlink, etc.
    /// </summary>
    /// <value>
    /// images = 1, 
    /// files = 2, 
    /// hyperlinks = 3, 
    /// quicklinks = 4, 
    /// forms = 5
    /// </value>
	public enum LibraryType: int
	{
        /// <summary>
        /// Numbering starts at 1, so 0 is not a defined library type.
        /// </summary>
        images = 1,
        files = 2,
        hyperlinks = 3,
		quicklinks = 4,
        forms = 5,
        /// <summary>
        /// The names the library manager uses.
        /// </summary>
        Image = images,
        File = files,
        HyperLink = hyperlinks,
        QuickLink = quicklinks,
        Form = forms
	}

	#endregion

}
