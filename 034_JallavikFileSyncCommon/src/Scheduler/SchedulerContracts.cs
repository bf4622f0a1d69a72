using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common.Scheduler.EventManager;

namespace Jallavik.FileSync.Common.Scheduler
{
    /// <summary>A schedule: the times at which something runs.</summary>
    public interface IScheduledItem
    {
        /// <summary>Adds to list the times of this schedule from begin (included) to end (excluded).</summary>
        void AddEventsInInterval(DateTime Begin, DateTime End, List<DateTime> List);

        /// <summary>The first time of this schedule after time (or at it, when allowExact); DateTime.MaxValue when none.</summary>
        DateTime NextRunTime(DateTime time, bool AllowExact);
    }

    /// <summary>Thins out the times a job would run in one interval.</summary>
    public interface IResultFilter
    {
        void FilterResultsInInterval(DateTime Start, DateTime End, List<DateTime> List);
    }

    /// <summary>Keeps the last time a timer ran its jobs.</summary>
    public interface IEventStorage
    {
        void RecordLastTime(DateTime Time);

        DateTime ReadLastTime();
    }

    public delegate void ScheduledEventHandler(object sender, ScheduledEventArgs e);

    public delegate void ExceptionEventHandler(object sender, ExceptionEventArgs e);
}

namespace Jallavik.FileSync.Common.Scheduler.MethodManager
{
    /// <summary>Supplies parameter values for a method a job calls.</summary>
    public interface IParameterSetter
    {
        void reset();

        bool GetParameterValue(System.Reflection.ParameterInfo pi, int ParameterLoc, ref object parameter);
    }

    /// <summary>A method a job calls, with the parameters set for it.</summary>
    public interface IMethodCall
    {
        ParameterSetterList ParamList { get; }

        object Execute();

        object Execute(IParameterSetter Params);

        void EventHandler(object obj, EventArgs e);

        IAsyncResult BeginExecute(AsyncCallback callback, object obj);

        IAsyncResult BeginExecute(IParameterSetter Params, AsyncCallback callback, object obj);
    }

    public delegate object Exec();

    public delegate object Exec2(IParameterSetter Params);

    /// <summary>Calls a delegate, with the parameters given at creation first.</summary>
    public class DelegateMethodCall : MethodCallBase, IMethodCall
    {
        private readonly Delegate _f;

        public DelegateMethodCall(Delegate f)
        {
            _f = f;
        }

        public DelegateMethodCall(Delegate f, params object[] Params)
        {
            _f = f;
            if (Params != null && Params.Length > 0)
            {
                ParamList.Add(new OrderParameterSetter(Params));
            }
        }

        public object Execute() { return _f.DynamicInvoke(GetParameterList(_f.Method)); }

        public object Execute(IParameterSetter Params) { return _f.DynamicInvoke(GetParameterList(_f.Method, Params)); }

        public void EventHandler(object obj, EventArgs e) { Execute(); }

        public IAsyncResult BeginExecute(AsyncCallback callback, object obj)
        {
            Exec exec = new Exec(this.Execute);
            return exec.BeginInvoke(callback, null);
        }

        public IAsyncResult BeginExecute(IParameterSetter Params, AsyncCallback callback, object obj)
        {
            Exec2 exec = new Exec2(this.Execute);
            return exec.BeginInvoke(Params, callback, null);
        }
    }

    /// <summary>
    /// The parameters a timer hands to a job: by type, the ScheduledEventArgs and the event time;
    /// any other object parameter gets the timer (the sender).
    /// </summary>
    public class EventParameterSetter : IParameterSetter
    {
        private readonly object _sender;
        private readonly DateTime _time;

        public EventParameterSetter(object sender, DateTime time)
        {
            _sender = sender;
            _time = time;
        }

        public void reset() { }

        public bool GetParameterValue(System.Reflection.ParameterInfo pi, int ParameterLoc, ref object parameter)
        {
            if (pi.ParameterType == typeof(ScheduledEventArgs) || pi.ParameterType == typeof(EventArgs))
            {
                parameter = new ScheduledEventArgs(_time);
                return true;
            }
            if (pi.ParameterType == typeof(DateTime))
            {
                parameter = _time;
                return true;
            }
            if (pi.ParameterType == typeof(object))
            {
                parameter = _sender;
                return true;
            }
            return false;
        }
    }
}
