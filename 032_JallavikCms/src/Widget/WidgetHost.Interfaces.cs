/*
 * Defines what a widget can reach through its host: its WidgetData, a title, whether it is
 * editable, how it expands, and a help file. It can save settings either as one string or per key,
 * read a setting by key, delete itself, and save or load its data members. The host exposes events
 * for edit, minimize, maximize, load, create and close.
 */
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Widget
{
    public enum Expandable
    {
        ExpandOnExpand,
        ExpandOnEdit,
        DontExpand
    }

    public interface IWidgetHost
    {
        Jallavik.Cms.PageBuilder.WidgetData WidgetInfo{get;}

        string Title {get;set;}

        bool IsEditable { get; }

        Expandable ExpandOptions { get; set; }

        string HelpFile { get; set; }

        void Save(string settings);

        void Save(string key, string value);

        string GetSetting(string key);

        void Delete();

        void SaveWidgetDataMembers();

        void LoadWidgetDataMembers();

        event EditDelegate Edit;

        event MinimizeDelegate Minimize;

        event MaximizeDelegate Maximize;

        event LoadDelegate Load;

        event CreateDelegate Create;

        event CloseDelegate Close;
    }
}
