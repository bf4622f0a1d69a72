using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Wizard
{
    /// <summary>
    /// Steps are ordered and unique by ID. The dictionary is kept in step with the list by the
    /// overrides below.
    /// </summary>
    public class WizardStepList : Collection<IWizardStep>
    {
        /// <summary>
        /// Adapter dictionary to easier lookup of steps by ID
        /// </summary>
        private Dictionary<string, IWizardStep> stepsById = new Dictionary<string, IWizardStep>();

        #region Constructors

        /// <summary>
        /// Default constructor for step list.
        /// </summary>
        public WizardStepList()
        {
        }

        /// <summary>
        /// Initialize the step list with an existing IEnumerable of steps.
        /// </summary>
        /// <param name="steps"></param>
        public WizardStepList(IEnumerable<IWizardStep> steps)
        {
            if (steps == null)
            {
                throw new ArgumentNullException("steps");
            }
            foreach (var step in steps)
            {
                this.Add(step);
            }
        }

        #endregion

        #region Indexers

        /// <summary>
        /// Get a step by id, raises KeyNotFound exception when key does not exist.
        /// </summary>
        /// <param name="id"></param>
        public IWizardStep this[string id]
        {
            get
            {
                // Any failure, including a null id, is reported as KeyNotFoundException.
                try
                {
                    return stepsById[id];
                }
                catch
                {
                    throw new KeyNotFoundException("There is no step in the wizard with the ID " + id);
                }
            }
        }

        #endregion

        /// <summary>
        /// Gets the list of enabled steps.
        /// </summary>
        /// <returns></returns>
        public List<IWizardStep> GetEnabledSteps()
        {
            return this.Where(s => !s.Disabled).ToList();
        }

        /// <summary>
        /// Given a step id, get the next enabled step. Accepts optional parameter to also return disabled steps.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="enabledOnly">Whether to exclude non-enabled steps.</param>
        /// <returns></returns>
        public IWizardStep GetFollowingStep(string id, bool enabledOnly)
        {
            // The indexer throws for an unknown id, so the null branch is reached only if a null
            // step was stored.
            var step = this[id];
            if (step != null)
            {
                // Walking the reversed list up to the step gives the later steps, and
                // LastOrDefault picks the one nearest the step. Returns null for the last step.
                return this.Reverse()
                    .TakeWhile(s => s != step)
                    .Where(s => enabledOnly ? !s.Disabled : true)
                    .LastOrDefault();
            }

            return step;
        }

        /// <summary>
        /// Given a step id, get the preceding enabled step. Accepts optional parameter to also return disabled steps.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="enabledOnly">Whether to exclude non-enabled steps.</param>
        /// <returns></returns>
        public IWizardStep GetPrecedingStep(string id, bool enabledOnly)
        {
            var step = this[id];
            if (step != null)
            {
                // Returns the nearest earlier step, or null for the first step.
                return this.TakeWhile(s => s != step)
                    .Where(s => enabledOnly ? !s.Disabled : true)
                    .LastOrDefault();
            }

            return step;
        }

        #region Collection<> Overrides

        /// <summary>
        /// Clear the step list and the id lookup.
        /// </summary>
        protected override void ClearItems()
        {
            // The lookup is cleared alongside the list, so stale ids cannot block re-adding.
            this.stepsById.Clear();
            base.ClearItems();
        }

        /// <summary>
        /// Insert into the step list, requiring an object that we can read the id property
        /// off of.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="item"></param>
        protected override void InsertItem(int index, IWizardStep item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item", "Cannot insert null into wizard step list");
            }

            if (string.IsNullOrEmpty(item.ID))
            {
                throw new ArgumentException("Cannot insert a step without an ID into wizard step list");
            }

            try
            {
                // Adding to the dictionary first means a duplicate ID fails before the list
                // changes.
                this.stepsById.Add(item.ID, item);
            }
            catch (Exception ex)
            {
                throw new ArgumentException("A step already exists with the ID \"" + item.ID + "\".", "item", ex);
            }

            base.InsertItem(index, item);
        }

        /// <summary>
        /// Remove item from the list, removing from the adapter dictionary as well.
        /// </summary>
        /// <param name="index"></param>
        protected override void RemoveItem(int index)
        {
            // remove step from lookup dictionary
            if (this[index] != null)
            {
                // IDs are stored in ViewState, so changing an ID after insertion leaves a stale
                // key here.
                this.stepsById.Remove(this[index].ID);
            }
            // remove step from the list
            base.RemoveItem(index);
        }

        /// <summary>
        /// Set a step into the list by index.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="item"></param>
        protected override void SetItem(int index, IWizardStep item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item", "Cannot set an item to null in a wizard step list");
            }
            // The same ID keeps the lookup entry, which is pointed at the new step object. A new
            // ID that is already in use throws after the old key has been removed.
            if (!this[index].ID.Equals(item.ID))
            {
                this.stepsById.Remove(this[index].ID);
                this.stepsById.Add(item.ID, item);
            }
            else
            {
                this.stepsById[item.ID] = item;
            }
            base.SetItem(index, item);
        }

        #endregion
    }
}
