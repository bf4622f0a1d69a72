using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// Events that are designed for use across process boundaries (i.e. IFrames), that are 
    /// lexically scoped, and that don't suck
    /// </summary>
    public class EventSwitch<T>
    {
        /// <summary>
        /// All EventSwitch&lt;T&gt; instantiations share this one request-scoped dictionary, keyed
        /// by handler type.
        /// </summary>
        private const string LIST_KEY = "eventswitcherdelegatelist";

        private delegate void Del(params object[] args);
        private static Dictionary<Type, List<Delegate>> eventlist;

        public EventSwitch()
            : base()
        {
            }

        /// <summary>
        ///  Register a new handler for a given event type.
        /// </summary>
        /// <param name="handler">A compatible method or delegate (must be Action<>)</param>
        public static void AddHandler(T handler)
        {
            // Handlers live in HttpContext.Items, so they last only for the current request and
            // need a live HttpContext.
            Dictionary<Type, List<Delegate>> list = null;
            //load existing list
            if (System.Web.HttpContext.Current.Items.Contains(LIST_KEY))
            {
                list = (Dictionary<Type, List<Delegate>>)System.Web.HttpContext.Current.Items[LIST_KEY];
                // The entry is removed here and added again below, because Items.Add throws on a
                // key that already exists.
                System.Web.HttpContext.Current.Items.Remove(LIST_KEY);
            }
            //or create a new one
            if (list == null)
                list = new Dictionary<Type, List<Delegate>>();
            //make sure there is a delegate
            if (!list.ContainsKey(typeof(T)))
            {
                list.Add(typeof(T), new List<Delegate>());
            }
            //add our event
            list[typeof(T)].Add(handler as Delegate);
            //write to HTTP context
            System.Web.HttpContext.Current.Items.Add(LIST_KEY, list);
        }

        /// <summary>
        /// Fire an event of the specified type, passing the given arguments.
        /// </summary>
        /// <param name="args"></param>
        public static void FireEvent(params object[] args)
        {
            Dictionary<Type,List<Delegate>> list = null;
            //load existing list out of context
            if (System.Web.HttpContext.Current.Items.Contains(LIST_KEY))
            {
                list = (Dictionary<Type, List<Delegate>>)System.Web.HttpContext.Current.Items[LIST_KEY];
            }
            //if we have a list and it contains the specified type, fire every event handler
            if (list != null && list.ContainsKey(typeof(T)))
            {
                // Copying to an array lets handlers register new handlers during firing without
                // breaking the loop.
                Delegate[] dels = list[typeof(T)].ToArray();
                foreach (Delegate d in dels)
                {
                    // The arguments must match each handler's signature; any exception a handler
                    // throws, wrapped in TargetInvocationException, stops the remaining handlers.
                    d.DynamicInvoke(args);
                }
            }
        }
    }
}
