using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class TabCollection : ControlCollection
    {
        public TabCollection(Control owner) : base(owner) { }

        /// <summary>
        /// Adds a <see cref="Tab"/> or one of the supporting controls to this collection.
        /// </summary>
        /// <param name="control">The control to add.</param>
        public override void Add(Control control)
        {
            // Besides Tab, only the wrapper, the script control, the selected-tab hidden field and
            // controls whose ID is "TabsTemplate" or "TabsPlaceholder" are accepted. Any other
            // control throws with the accordion's message.
            if (control is AccordionWrapper || control is Tab || control.ID == "TabsTemplate" || control.ID == "TabsPlaceholder" || control is JallavikJsControl || control is SelectedTabHiddenField)
            {
                base.Add(control);
            }
            else
            {
                throw new ArgumentException(AccordionBase.InvalidTypeMessage);
            }
        }

        /// <summary>
        /// Inserts a <see cref="Tab"/> or one of the supporting controls into this collection.
        /// </summary>
        /// <param name="index">The index to insert the control at.</param>
        /// <param name="tab">The control to insert.</param>
        public override void AddAt(int index, Control tab)
        {
            // AddAt accepts the same controls as Add except SelectedTabHiddenField, which can only
            // be appended.
            if (tab is AccordionWrapper || tab is Tab || tab.ID == "TabsTemplate" || tab.ID == "TabsPlaceholder" || tab is JallavikJsControl)
            {
                base.AddAt(index, tab);
            }
            else
            {
                throw new ArgumentException(AccordionBase.InvalidTypeMessage);
            }
        }
        
        /// <summary>
        /// Returns an existing <see cref="Tab"/>.
        /// </summary>
        /// <param name="i">The index of the <see cref="Tab"/>.</param>
        public Tab this[int i]
        {
            get
            {
                // The cast throws InvalidCastException when the item at i is one of the supporting
                // controls rather than a Tab.
                return ((Tab)base[i]);
            }            
        }
    }
}
