/*
 * Gives each EkWebControl a lazily created ControlCache and a CacheInterval property whose change
 * marks the control dirty and refills its design-time view. ControlCache stores nothing itself:
 * each of its methods forwards its arguments unchanged to the static Cache class. All controls
 * therefore share one store, and two controls that use the same identifier read and overwrite the
 * same entry.
 */
namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using System.Web.UI.WebControls.WebParts;

    /// <summary>Members of EkWebControl that its controls use and EkWebControl.cs lacks.</summary>
    public abstract partial class EkWebControl
    {
        protected double _CacheInterval;
        protected double _cacheIntervalValue;
        private ControlCache _cache;

        /// <summary>The controls' cache (Cache) as the control reaches it (Cache.X, this.Cache.X).</summary>
        protected ControlCache Cache
        {
            // Created on first access and then kept for the life of the control. Because it only
            // forwards calls, creating it costs no more than the object itself.
            get { return _cache ?? (_cache = new ControlCache()); }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue(0)]
        [Description("The time, in seconds, that the control's data is cached (0: not cached).")]
        public virtual double CacheInterval
        {
            get { return _CacheInterval; }
            set
            {
                // The equality guard stops an unchanged assignment from calling SetDirty or
                // running DesignTimeFill again. The value itself is not range-checked, so a
                // negative number is stored as given.
                if (_CacheInterval != value)
                {
                    _CacheInterval = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

    }

    /// <summary>
    /// A control's handle on the controls' cache (the static Cache): the same calls, and the
    /// interval a control keeps with it.
    /// </summary>
    public class ControlCache
    {
        /// <summary>
        /// The forwarding methods below never read this value. Each one that needs an interval
        /// takes it as an argument.
        /// </summary>
        public double CacheInterval { get; set; }

        public bool Cacheable()
        {
            return Jallavik.Cms.Controls.Cache.Cacheable();
        }

        public bool Cacheable(bool forcelogin)
        {
            return Jallavik.Cms.Controls.Cache.Cacheable(forcelogin);
        }

        public int CacheLevel()
        {
            return Jallavik.Cms.Controls.Cache.CacheLevel();
        }

        public bool IsCached(string identifier)
        {
            return Jallavik.Cms.Controls.Cache.IsCached(identifier);
        }

        public object GetCache(string identifier)
        {
            return Jallavik.Cms.Controls.Cache.GetCache(identifier);
        }

        public void PutCache(string identifier, object cacheitem)
        {
            Jallavik.Cms.Controls.Cache.PutCache(identifier, cacheitem);
        }

        public void PutCache(string identifier, object cacheitem, string dependency)
        {
            Jallavik.Cms.Controls.Cache.PutCache(identifier, cacheitem, dependency);
        }

        /// <summary>
        /// This overload passes its own lifetime in seconds for this one entry. The other overloads
        /// pass either no lifetime or a dependency name.
        /// </summary>
        public void PutCache(string identifier, object cacheitem, double seconds)
        {
            Jallavik.Cms.Controls.Cache.PutCache(identifier, cacheitem, seconds);
        }
    }
}
