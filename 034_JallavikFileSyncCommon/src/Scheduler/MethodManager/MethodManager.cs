/*
 * Invokes a reflected method with an argument array assembled from pluggable parameter setters.
 * DynamicMethodCall holds a target object, which is null for static methods, and a MethodInfo, and
 * it owns one ParameterSetterList. Before each call that list resets every setter and then fills
 * each parameter by asking its setters in the order they were added, and the first setter that
 * answers wins. A setter passed to Execute is asked only for parameters no stored setter filled,
 * and parameters nobody fills stay null. Because the list and its setter state belong to the
 * instance, overlapping calls on the same instance share the setters' positions.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Jallavik.FileSync.Common.Scheduler.MethodManager
{
    public class MethodCallBase
    {
        private ParameterSetterList _ParamList = new ParameterSetterList();
        public ParameterSetterList ParamList
        {
            get { return _ParamList; }
        }
       
        protected object[] GetParameterList(System.Reflection.MethodInfo Method)
        {
            // Resetting first lets position-based setters start again from their first value on
            // each call.
            ParamList.reset();
            object[] Ret = ParamList.GetParameters(Method);
            return Ret;
        }

        protected object[] GetParameterList(System.Reflection.MethodInfo Method, IParameterSetter Params)
        {
            ParamList.reset();
            object[] Ret = ParamList.GetParameters(Method,Params);
            return Ret;
        }
    }

    /// <summary>
    /// For example, stored OrderParameterSetter(1, "a") and method f(int x, string y, int z) give
    /// x=1 and y="a". Then z comes from the setter passed to Execute(Params), or stays null.
    /// </summary>
    public class DynamicMethodCall : MethodCallBase, IMethodCall
    {
        private object _obj;
        private System.Reflection.MethodInfo _method;

        private Exec _exec;

        public DynamicMethodCall( System.Reflection.MethodInfo method)
        {
            _obj = null;
            _method = method;
        }
        
        public DynamicMethodCall( Object obj, System.Reflection.MethodInfo method)
        {
            _obj = obj;
            _method = method;
        }

        public DynamicMethodCall(Object obj, System.Reflection.MethodInfo method, IParameterSetter setter)
        {
            _obj = obj;
            _method = method;
            // This is the only constructor that preloads a setter; the others start with an empty
            // list.
            ParamList.Add(setter);
        }
    
        public System.Reflection.MethodInfo Method
        {
            get { return _method; }
            set { _method = value; }
        }

        public object Execute() { return _method.Invoke(_obj,GetParameterList(Method)); }

        public object Execute( IParameterSetter Params) { return _method.Invoke(_obj, GetParameterList(Method,Params)); }

        public  void EventHandler(object obj, EventArgs e)
        {
            Execute();
        }

        #region Async
        public IAsyncResult BeginExecute(AsyncCallback callback, object obj)
        {          
            // The delegate is kept in a field, so a later BeginExecute replaces the earlier one.
            _exec = new Exec(this.Execute);
            return _exec.BeginInvoke(callback,null);            
        }

        /// <summary>
        /// A fresh delegate for each call, unlike the overload above, which stores its delegate in
        /// a field.
        /// </summary>
        public IAsyncResult BeginExecute(IParameterSetter Params,AsyncCallback callback, object obj)
        {   
            Exec2 newExec = new Exec2(this.Execute);
            return newExec.BeginInvoke(Params, callback, null);
        }
        #endregion 
    }

    [Serializable]
    public class NamedParameterSetter : IParameterSetter
    {
        private Hashtable _Params;

        public NamedParameterSetter(Hashtable Params)
        { _Params = Params; }

        public void reset() { }

        /// <summary>
        /// Matches by parameter name only; the position argument is ignored, and a key with a null
        /// value still counts as found.
        /// </summary>
        public bool GetParameterValue(System.Reflection.ParameterInfo pi, int ParameterLoc, ref object parameter)
        {
            string Name = pi.Name;

            if (!_Params.ContainsKey(Name))
                return false;

            parameter = _Params[Name];
            return true;
        }
    }

    public class OrderParameterSetter : IParameterSetter
    {
        private Object[] _ParamList;
        private int _counter;

        public OrderParameterSetter(params object [] _Params)
        { _ParamList = _Params; }

        public void reset() { _counter = 0; }

        /// <summary>
        /// Hands out values strictly in sequence and ignores the name and position it is given.
        /// Once the values run out, it returns false so that later setters can answer.
        /// </summary>
        public bool GetParameterValue(System.Reflection.ParameterInfo pi,int ParameterLoc, ref object parameter)
        {
            if (_counter >= _ParamList.Length)
                return false;
            
            parameter = _ParamList[_counter++];
            return true;
        }
    }

    public class ParameterSetterList
    {
        private List<IParameterSetter> _List = new List<IParameterSetter>();

        public void Add(IParameterSetter setter)
        { _List.Add(setter); }
  
        public IParameterSetter[] ToArray() { return _List.ToArray(); }

        public void reset()
        {
            foreach (IParameterSetter setter in _List)
                setter.reset();
        }

        public object[] GetParameters(System.Reflection.MethodInfo Method)
        {            
            System.Reflection.ParameterInfo[] plist = Method.GetParameters();

            object[] Values = new object[plist.Length];

            for(int i=0;i<plist.Length;i++)
            {
                SetValue(plist[i], i, ref Values[i]);
            }

            return Values;
        }

        /// <summary>
        /// Unlike the one-argument overload, this one falls back to LastSetter, and it ignores
        /// LastSetter's return value; an unanswered parameter keeps its null.
        /// </summary>
        public object[] GetParameters(System.Reflection.MethodInfo Method, IParameterSetter LastSetter)
        {
            System.Reflection.ParameterInfo[] plist = Method.GetParameters();

            object[] Values = new object[plist.Length];

            for (int i = 0; i < plist.Length; i++)
            {
                if (!SetValue(plist[i], i, ref Values[i]))
                    LastSetter.GetParameterValue(plist[i], i, ref Values[i]);
            }

            return Values;
        }

        /// <summary>
        /// Stops at the first setter that answers. Later setters are not asked about that
        /// parameter, so a position-based setter is not advanced by it.
        /// </summary>
        private bool SetValue(System.Reflection.ParameterInfo Info, int i, ref object Value)
        {
            foreach (IParameterSetter setter in _List)
            {
                if (setter.GetParameterValue(Info, i, ref Value))
                    return true;
            }

            return false;
        }
    }
}
