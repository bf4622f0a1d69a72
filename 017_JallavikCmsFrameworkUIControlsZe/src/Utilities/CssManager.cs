using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities
{
    /// <summary>
    /// Builds the class attribute of a control from its control class and its CSS class.
    /// </summary>
    public class CssManager
    {
        public CssManager(string controlClass = null)
        {
            ControlClass = controlClass;
        }

        public string CssClass { get; set; }

        public string ControlClass { get; set; }

        public string ClassAttribute
        {
            get
            {
                // Control class comes first, then CSS classes. For example "zenteto-wizard" plus
                // "a b" renders ` class="zenteto-wizard a b"`.
                List<string> classes = CombineClasses(ControlClass);
                classes = CombineClasses(CssClass, classes);

                if (classes.Count > 0)
                {
                    return " class=\"" + String.Join(" ", classes.ToArray()) + "\"";
                }

                // Returns an empty string when there are no classes, so no empty class attribute
                // is written.
                return String.Empty;
            }
        }

        public override string ToString()
        {
            return ClassAttribute;
        }

        private List<string> CombineClasses(string spaceDelimitedClasses, List<string> list = null)
        {
            list = list ?? new List<string>();

            if (!String.IsNullOrEmpty(spaceDelimitedClasses))
            {
                // Splits on single spaces only; double spaces produce empty entries that show up
                // as extra spaces.
                foreach (string cssClass in spaceDelimitedClasses.Split(' '))
                {
                    list.Add(cssClass);
                }
            }

            return list;
        }
    }
}
