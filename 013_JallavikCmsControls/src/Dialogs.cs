namespace Jallavik.Cms.Controls
{
    using System;
    using System.Windows.Forms;

    /// <summary>What a design-time CmsExplorer dialog lets a developer pick.</summary>
    public enum DisplayType
    {
        None, Default, Content, HTML, Form, SmartForm, File, Image, Collection, Menu, Metadata, Folder, Folders,
        BusinessRules,
        ListSummary, ListSummaryRecursive, BlogEntries, UseBlogUI, UseAnalyticsUI, Calendar, Poll, Product, Group,
        Taxonomy, ContentRating, HTML_Editor, Asset, dtAssetConfig, dtTaxonomy, dtFolder, Catalog, Blog
    }

    /// <summary>
    /// Base of the design-time dialogs that the controls' property editors open in Visual Studio:
    /// a value (an id, a path, a name) and a language, with OK and Cancel.
    /// </summary>
    public class ValueDialog : Form
    {
        protected readonly TextBox ValueBox = new TextBox();
        protected readonly NumericUpDown LanguageBox = new NumericUpDown { Maximum = int.MaxValue };

        public ValueDialog(string title, object value, int languageId)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ValueBox.Text = Convert.ToString(value);
            LanguageBox.Value = Math.Max(0, languageId);
            ValueBox.SetBounds(10, 10, 200, 20);
            LanguageBox.SetBounds(10, 40, 200, 20);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            ok.SetBounds(10, 70, 90, 25);
            cancel.SetBounds(120, 70, 90, 25);
            Controls.AddRange(new Control[] { ValueBox, LanguageBox, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new System.Drawing.Size(220, 105);
        }

        public int LanguageID
        {
            get { return (int)LanguageBox.Value; }
        }

        public int LanguageId
        {
            get { return LanguageID; }
        }

        protected long SelectedNumber()
        {
            long id;
            return long.TryParse(ValueBox.Text.Trim(), out id) ? id : 0;
        }
    }

    /// <summary>Design-time picker of a CMS item (content, folder, collection, menu, ...) by its id.</summary>
    public partial class CmsExplorer : ValueDialog
    {
        public CmsExplorer(DisplayType type, object value, int languageId)
            : base("Select " + type, value, languageId)
        {
            CmsType = type;
        }

        public DisplayType CmsType { get; set; }

        public long GetSelectedID()
        {
            return SelectedNumber();
        }

        public long GetFolderID()
        {
            return SelectedNumber();
        }

        public long GetSelectedFolder()
        {
            return SelectedNumber();
        }

        public string GetSelectedMetaData()
        {
            return ValueBox.Text.Trim();
        }
    }

    /// <summary>Design-time picker of a content language.</summary>
    public class LanguageSelectDialog : ValueDialog
    {
        public LanguageSelectDialog(int languageId)
            : base("Select language", string.Empty, languageId)
        {
            ValueBox.Enabled = false;
        }
    }

    /// <summary>Design-time dialog for the address of the site's server control web service (WSPath).</summary>
    public class SelectWS : ValueDialog
    {
        public SelectWS()
            : base("Server control web service", CmsConnection.GetSitePath(), 0)
        {
            LanguageBox.Enabled = false;
        }

        public string BuildPath()
        {
            return ValueBox.Text.Trim();
        }
    }

    /// <summary>Design-time picker of a taxonomy path.</summary>
    public class TaxonomyBrowserDialog : ValueDialog
    {
        public TaxonomyBrowserDialog(object value, int languageId)
            : base("Select taxonomy", value, languageId)
        {
        }

        public string GetSelectedDirectory()
        {
            return ValueBox.Text.Trim();
        }
    }

    /// <summary>
    /// Design-time dialog (LoginUITypeEditor) in which a developer gives a CMS user name and
    /// password; Authenticated tells the controls' Authenticated property whether a login was
    /// given in this session.
    /// </summary>
    public class LoginDialog : ValueDialog
    {
        private static bool _authenticated;

        public LoginDialog()
            : base("Log in", string.Empty, 0)
        {
            LanguageBox.Visible = false;
            Controls.Add(new TextBox { UseSystemPasswordChar = true, Bounds = LanguageBox.Bounds });
        }

        public static bool Authenticated
        {
            get { return _authenticated; }
        }

        protected override void OnClosed(EventArgs e)
        {
            if (DialogResult == DialogResult.OK && ValueBox.Text.Trim().Length > 0)
            {
                _authenticated = true;
            }
            base.OnClosed(e);
        }
    }
}
