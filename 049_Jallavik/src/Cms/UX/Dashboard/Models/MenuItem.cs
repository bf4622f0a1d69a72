namespace Jallavik.Cms.UX.Dashboard.Models
{
    /// <summary>
    /// An action on a query result: its title and the script that runs on a click.
    /// </summary>
    public class MenuItem
    {
        public string Title { get; set; }

        public string OnClick { get; set; }
    }
}
