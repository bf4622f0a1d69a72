using System;
using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Xunit;
using TreeNodeCollection = Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tests
{
    /// <summary>A page that places the given controls and runs one request through them.</summary>
    public class WidgetPage : Page
    {
        public Action<Page> Build;

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            Build(this);
        }

        public string Run()
        {
            var output = new StringWriter();
            var context = new HttpContext(new SimpleWorkerRequest("/", Path.GetTempPath(), "default.aspx", "", output)) { Handler = this };
            ProcessRequest(context);
            context.Response.Flush();
            return output.ToString();
        }
    }

    /// <summary>
    /// A tree template as the site's .ascx templates are: the placeholder for the tree's state
    /// fields, and the tree's data as the template serializes it.
    /// </summary>
    public class DataTemplate : TreeTemplateBase
    {
        private readonly PlaceHolder fields = new PlaceHolder();

        public DataTemplate()
        {
            Controls.Add(fields);
        }

        protected override PlaceHolder ControlPlaceHolder
        {
            get { return fields; }
        }

        public override string SerializeData(TreeNodeCollection data, bool ajaxCallback)
        {
            return JSON = base.SerializeData(data, ajaxCallback);
        }
    }

    public class WidgetsTests
    {
        /// <summary>
        /// A tree bound to a parent node with a child renders its template with the tree's state
        /// fields, and hands it the nodes nested as given: the child inside the parent's items.
        /// </summary>
        [Fact]
        public void TreeRendersNestedItems()
        {
            var child = new TreeNode { Id = "2", Text = "Child" };
            var parent = new TreeNode { Id = "1", Text = "Parent", Items = new TreeNodeCollection { child } };
            var template = new DataTemplate();
            var tree = new Tree { ID = "tree" };

            string html = new WidgetPage
            {
                Build = page =>
                {
                    page.Controls.Add(tree);
                    tree.Template = template;
                    tree.DataSource = new TreeNodeCollection { parent };
                    tree.DataBind();
                }
            }.Run();

            Assert.Contains("postbackJson", html);
            Assert.Matches("\"Id\":\"1\",\"Items\":\\[\\{[^{}]*\"Id\":\"2\"[^{}]*\"Text\":\"Child\"[^{}]*\\}\\][^{}]*\"Text\":\"Parent\"", template.JSON);
            Assert.Equal("Child", tree.GetNode("2").Text);
        }

        /// <summary>
        /// The rename processor moves an upload stored under its id to the file's name, replacing
        /// a file of that name.
        /// </summary>
        [Fact]
        public void UploadedFileIsRenamedOverAnOldOne()
        {
            string dir = Path.Combine(Path.GetTempPath(), "017-upload-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                System.IO.File.WriteAllText(Path.Combine(dir, "f00d"), "new");
                System.IO.File.WriteAllText(Path.Combine(dir, "a.txt"), "old");

                new RenameFileUploadedProcessor().ProcessFile(null, dir, "f00d", "a.txt", null);

                Assert.Equal("new", System.IO.File.ReadAllText(Path.Combine(dir, "a.txt")));
                Assert.False(System.IO.File.Exists(Path.Combine(dir, "f00d")));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}
