/*
 * Base for composite widgets that load a template control and attach JavaScript modules sharing
 * one metadata object. At init, outside design mode, it loads the template named by
 * DefaultTemplate from the server template path and adds it as a child. At load, every entry in
 * Modules receives the shared MetaData, and if ModulePlaceHolder is set, a fresh control is loaded
 * from each module's DefaultTemplate and added there with the same metadata. Target IDs and CSS
 * classes come from comma-separated strings. Four inherited styling properties are hidden from
 * callers.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Web.UI;
    using Core;
    using Core.Validation;

    [ParseChildren(ChildrenAsProperties = true)]
    public abstract class JavaScriptGroupBase<T> : CompositeWidgetBase, INamingContainer where T : class
    {

        private string _targetIDs;
        private string _targetCssClasses;
        /// <summary>
        /// Created lazily by MetaData, and then the same instance is handed to every module, so
        /// they all see one shared state.
        /// </summary>
        private JavaScriptGroupMetaData _metaData { get; set; }


        public string AssociatedTargetIDs 
        { 
            // Null reads as empty, so the split below never sees null.
            get {return _targetIDs ?? string.Empty; }
            set { _targetIDs = value; }                
        }
        public string AssociatedTargetCssClasses 
        { 
            get {return _targetCssClasses ?? string.Empty; }
            set { _targetCssClasses = value; }             
        }
        public JavaScriptGroupMetaData MetaData
        {
            // The first read creates the instance, and every later read returns it.
            get { return _metaData ?? (_metaData = new JavaScriptGroupMetaData()); }
        }
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        protected abstract string DefaultTemplate { get; }
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public TemplateBase<T> Template { get; set; }
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Control ModulePlaceHolder { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ModuleCollection Modules { get; set; }

        /// <summary>
        /// With no IDs, yields a single empty string rather than nothing. Each ID is looked up
        /// after trimming; a found control yields its ClientID, otherwise the ID itself, trimmed.
        /// </summary>
        public IEnumerable<string> GetTargetIDs()
        {            
            if (string.IsNullOrEmpty(AssociatedTargetIDs))
            {
                yield return string.Empty;
            }
            else
            {                
                // The split keeps empty entries, so "a,,b" yields a blank ID between "a" and "b".
                string[] ids = AssociatedTargetIDs.Split(",".ToCharArray());
                foreach (string id in ids)
                {
                    // The lookup uses the trimmed ID, but the trimmed raw ID is returned when
                    // nothing is found.
                    var targetControl = ValidationUtilities.GetAssociatedControl(this, id.Trim());

                    yield return (targetControl != null ? targetControl.ClientID : id).Trim();
                }
            }
        }
        /// <summary>
        /// Follows the same rule as GetTargetIDs: an empty setting yields one empty string, and
        /// otherwise each piece is trimmed, so "a , b" gives "a" and "b".
        /// </summary>
        public IEnumerable<string> GetTargetCssClasses()
        {                        
            if (string.IsNullOrEmpty(AssociatedTargetCssClasses))
            {
                yield return string.Empty;
                yield break;
            }
            string[] cssClasses = AssociatedTargetCssClasses.Split(",".ToCharArray());

            foreach (string cssClass in cssClasses)
            {
                yield return cssClass.Trim();
            }            
        }
        /// <summary>
        /// The three aggregate properties are recomputed from the metadata's own state on every
        /// call, and then the shared instance itself is returned.
        /// </summary>
        public virtual JavaScriptGroupMetaData GetMetaData()
        {           
            MetaData.AllTriggers = MetaData.GetAllTriggers();
            MetaData.AllEvents = MetaData.GetEvents();
            MetaData.AllTargets = MetaData.GetAllTargets();
            return MetaData;
        }
        protected override void OnInit(EventArgs e)
        {
            // Binding runs before the template is added, so this call binds only the children
            // present at that point.
            this.DataBind();
            // In design mode no context service is created and no template is loaded.
            if (!this.DesignMode)
            {
                Jallavik.Cms.Interfaces.Context.ICmsContextService context = ServiceFactory.CreateCmsContextService(); 
                // The path is the server template path plus "/ZenteTo/JavaScriptGroups/" plus
                // DefaultTemplate.
                this.Template = this.Page.LoadControl(
                    context.ServerControlTemplatePath + "/ZenteTo/JavaScriptGroups/" + DefaultTemplate) as TemplateBase<T>;
                this.Controls.Add(this.Template);
            }

            base.OnInit(e);
        }

        protected override void OnLoad(EventArgs e)
        {
            // Runs at load, after the template was added during init, so ModulePlaceHolder must be
            // set by then for module controls to be created.
            AddJavaScriptModules();

            base.OnLoad(e);
        }

        /// <summary>
        /// A null Modules collection throws, while an empty one passes silently. Each entry is cast
        /// to JavaScriptModuleBase by the foreach.
        /// </summary>
        public void AddJavaScriptModules()
        {
            if (Modules != null)
            {
                foreach (JavaScriptModuleBase module in Modules)
                {
                    module.MetaData = MetaData;
                    if (ModulePlaceHolder != null)
                    {
                        // A new control is loaded from the module's DefaultTemplate path; the
                        // declared module itself is not added to the placeholder.
                        var newMod = (JavaScriptModuleBase)this.Page.LoadControl(module.DefaultTemplate);
                        newMod.MetaData = MetaData;
                        ModulePlaceHolder.Controls.Add(newMod);
                    }

                }
            }
            else
            {
                throw new InvalidOperationException(
                    "JavaScript Group controls require a list of one or more JavaScript Modules to render properly.");
            }
        }

        /// <summary>
        /// Obsolete with error set to true makes any compiled reference to this property fail,
        /// while the accessors still delegate to the base.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string CssClass
        {
            get { return base.CssClass; }
            set { base.CssClass = value; }
        }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool Enabled
        {
            get { return base.Enabled; }
            set { base.Enabled = value; }
        }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override short TabIndex
        {
            get { return base.TabIndex; }
            set { base.TabIndex = value; }
        }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string ToolTip
        {
            get { return base.ToolTip; }
            set { base.ToolTip = value; }
        }
    }
}
