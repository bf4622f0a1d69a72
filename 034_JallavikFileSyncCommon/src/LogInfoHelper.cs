/*
 * Builds the caller description that the log formatter puts into each log line. The nearest stack
 * frame outside the logging classes supplies a type and method name, and any parameter values
 * passed in are matched by position to that method's parameters. Values of the listed scalar,
 * scalar-array and List types are written inline as name='value' pairs. Other values are handed,
 * with their names, to PersistentErrorDumpStorage, and only the GUID of that stored record goes
 * into the text. The static constructor fills two type lists once, and later lookups only read
 * them, each under its own lock.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Diagnostics;
using Jallavik.WindowsServices.Common;
using System.Reflection;
using System.ServiceModel;

namespace Jallavik.FileSync.Common
{
    public static class LogInfoHelper
    {
        #region fields

        /// <summary>
        /// Parameter types whose values are written inline with ToString: the scalar types plus the
        /// matching List&lt;T&gt; types, so a List parameter takes the same path as an int or a
        /// string.
        /// </summary>
        private static List<Type> _primitiveTypes = new List<Type>();
        /// <summary>
        /// Each list has its own lock object, so a check against one list never waits on a check
        /// against the other.
        /// </summary>
        private static object _primitiveTypesSyncLock = new object();
        /// <summary>
        /// Array types whose elements are written one by one. The lookup is by exact Type, so int[]
        /// matches but object[] or int[,] goes to the dump path.
        /// </summary>
        private static List<Type> _primitiveTypeArrays = new List<Type>();
        private static object _primitiveTypeArraysSyncLock = new object();

        #endregion fields

        #region ctors

        /// <summary>
        /// Fills both lists once before first use, and nothing else in this class adds to them.
        /// </summary>
        static LogInfoHelper()
        {
            _primitiveTypes.Add(typeof(short));
            _primitiveTypes.Add(typeof(Int32));
            _primitiveTypes.Add(typeof(long));
            _primitiveTypes.Add(typeof(string));
            _primitiveTypes.Add(typeof(DateTime));
            _primitiveTypes.Add(typeof(Byte));
            _primitiveTypes.Add(typeof(decimal));
            _primitiveTypes.Add(typeof(Boolean));
            _primitiveTypes.Add(typeof(Char));
            _primitiveTypes.Add(typeof(SByte));
            _primitiveTypes.Add(typeof(UInt16));
            _primitiveTypes.Add(typeof(UInt32));
            _primitiveTypes.Add(typeof(UInt64));
            _primitiveTypes.Add(typeof(Single));
            _primitiveTypes.Add(typeof(double));
            _primitiveTypeArrays.Add(typeof(short[]));
            _primitiveTypeArrays.Add(typeof(Int32[]));
            _primitiveTypeArrays.Add(typeof(long[]));
            _primitiveTypeArrays.Add(typeof(string[]));
            _primitiveTypeArrays.Add(typeof(DateTime[]));
            _primitiveTypeArrays.Add(typeof(Byte[]));
            _primitiveTypeArrays.Add(typeof(decimal[]));
            _primitiveTypeArrays.Add(typeof(Boolean[]));
            _primitiveTypeArrays.Add(typeof(Char[]));
            _primitiveTypeArrays.Add(typeof(SByte[]));
            _primitiveTypeArrays.Add(typeof(UInt16[]));
            _primitiveTypeArrays.Add(typeof(UInt32[]));
            _primitiveTypeArrays.Add(typeof(UInt64[]));
            _primitiveTypeArrays.Add(typeof(Single[]));
            _primitiveTypeArrays.Add(typeof(double[]));

            _primitiveTypes.Add(typeof(List<short>));
            _primitiveTypes.Add(typeof(List<Int32>));
            _primitiveTypes.Add(typeof(List<long>));
            _primitiveTypes.Add(typeof(List<string>));
            _primitiveTypes.Add(typeof(List<DateTime>));
            _primitiveTypes.Add(typeof(List<Byte>));
            _primitiveTypes.Add(typeof(List<decimal>));
            _primitiveTypes.Add(typeof(List<Boolean>));
            _primitiveTypes.Add(typeof(List<Char>));
            _primitiveTypes.Add(typeof(List<SByte>));
            _primitiveTypes.Add(typeof(List<UInt16>));
            _primitiveTypes.Add(typeof(List<UInt32>));
            _primitiveTypes.Add(typeof(List<UInt64>));
            _primitiveTypes.Add(typeof(List<Single>));
            _primitiveTypes.Add(typeof(List<double>));
        }

        #endregion ctors

        #region methods

        /// <summary>
        /// Exact-type test against _primitiveTypes. Monitor.Enter with lockTaken makes sure Exit
        /// runs only if the lock was really acquired. Nullable or derived types such as int? are
        /// not in the list, so they count as non-primitive.
        /// </summary>
        private static bool IsPrimitiveType(Type compared)
        {
            bool lockTaken = false;
            bool isPrimitive;

            try
            {
                System.Threading.Monitor.Enter(_primitiveTypesSyncLock, ref lockTaken);
                isPrimitive = _primitiveTypes.Contains(compared);
            }
            finally
            {
                if (lockTaken) System.Threading.Monitor.Exit(_primitiveTypesSyncLock);
            }

            return isPrimitive;
        }
        /// <summary>
        /// Same locked exact-type test, made against the array list.
        /// </summary>
        private static bool IsPrimitiveTypeArray(Type compared)
        {
            bool lockTaken = false;
            bool isPrimitive;

            try
            {
                System.Threading.Monitor.Enter(_primitiveTypeArraysSyncLock, ref lockTaken);
                isPrimitive = _primitiveTypeArrays.Contains(compared);
            }
            finally
            {
                if (lockTaken) System.Threading.Monitor.Exit(_primitiveTypeArraysSyncLock);
            }

            return isPrimitive;
        }

        /// <summary>
        /// Gets caller trace and parameter values to make pieces of info[methodname, paramitervalues] available for logs.
        /// </summary>
        /// <returns></returns>
        public static string GetCallingMethodInfo(object[] parameterValues = null)
        {
            try
            {
                StringBuilder sReturn = new StringBuilder();
                // Frame 0 is this method itself, so the walk goes outward from here toward the
                // code that asked for the log.
                StackTrace currentStackTrace = new StackTrace();
                StackFrame[] stackFrames = currentStackTrace.GetFrames();

                for (int i = 0; i < stackFrames.Length; i++)
                {
                    MethodBase methodBase = stackFrames[i].GetMethod();
                    ParameterInfo[] parameters = stackFrames[i].GetMethod().GetParameters();

                    // Frames declared by the logging types are passed over, so the text names the
                    // code that asked for the log rather than the logger. The first other frame
                    // wins and the loop stops: a call from SyncService.Run gives the prefix
                    // SyncService::.
                    if (methodBase != null && methodBase.DeclaringType != null &&
                        methodBase.DeclaringType != typeof(LogInfoHelper) &&
                        methodBase.DeclaringType != typeof(WriterFormatter) &&
                        methodBase.DeclaringType != typeof(ConsoleWriter) &&
                        methodBase.DeclaringType != typeof(DebugWriter) &&
                        methodBase.DeclaringType != typeof(NonVerboseWriter)
                        )
                    {
                        sReturn.Append(methodBase.DeclaringType.Name);
                        sReturn.Append("::");

                        HandleParameterValueLogging(parameterValues, sReturn, methodBase, parameters);
                        break;
                    }
                }

                // The result is empty when every frame belongs to one of the skipped types.
                return sReturn.ToString();
            }
            catch (Exception ex)
            {
                // Any failure while reading the stack is printed to the console and yields an
                // empty string, so building a log line does not throw from here.
                Console.WriteLine(ex);

                return "";
            }
        }

        /// <summary>
        /// Appends the method name and, when values were given, a parenthesised list. Values pair
        /// with parameters by index: for Run(string path, int count) with values {"C:\\x", 3}, the
        /// text is Run(path='C:\x', count='3'). Without values, the text is just Run().
        /// </summary>
        private static void HandleParameterValueLogging(object[] parameterValues, StringBuilder sReturn, MethodBase methodBase, ParameterInfo[] parameters)
        {
            if (parameterValues != null && parameterValues.Length > 0)
            {
                List<object> nonPrimitiveTypeData = new List<object>();
                List<string> nonPrimitiveTypeNames = new List<string>();
                List<string> validParameterNames = parameters.Select(p => p.Name).ToList();
                StringBuilder parameterValueBuilder = new StringBuilder();
                parameterValueBuilder.Append(methodBase.Name + "(");
                // counter counts inline entries only, so the first inline entry gets no leading
                // comma even if non-primitive parameters came before it.
                int counter = 0;
                for (int i = 0; i < parameterValues.Length; i++)
                {
                    if (i < parameters.Length && IsPrimitiveType(parameters[i].ParameterType) && validParameterNames.Count >= i)
                    {
                        LogPrimitiveTypeParameterValue(parameterValues[i], validParameterNames[i], parameterValueBuilder, counter);
                        counter++;
                    }
                    else if (i < parameters.Length && IsPrimitiveTypeArray(parameters[i].ParameterType) && validParameterNames.Count >= i)
                    {
                        LogPrimitiveTypeArrayParameterValues(parameterValues[i], validParameterNames[i], parameterValueBuilder, counter);
                        counter++;
                    }
                    else
                    {
                        // Values whose index has no matching parameter fail this test and are
                        // dropped.
                        if ((i < validParameterNames.Count))
                        {
                            nonPrimitiveTypeData.Add(parameterValues[i]);
                            nonPrimitiveTypeNames.Add(validParameterNames[i]);
                        }
                    }
                }

                // Non-primitive values are not written into the line. They go to the dump store,
                // and the line carries the record's GUID: for Run(Schedule s, int count) the text
                // is Run(count='5', Rest=<guid>).
                if (nonPrimitiveTypeData.Count > 0)
                {
                    var memInfo = SaveNonPrimitiveTypeValuesToMemoryDump(parameterValues, methodBase, nonPrimitiveTypeNames);
                    parameterValueBuilder.Append(", Rest=" + memInfo.Identifier.ToString());
                }

                parameterValueBuilder.Append(")");
                sReturn.Append(parameterValueBuilder.ToString());
            }
            else
            {
                sReturn.Append(methodBase.Name + "()");
            }
        }

        /// <summary>
        /// Writes name='[a,b,]' for a non-empty array, name=[NULL] for null, and
        /// name=[NULL_OR_EMPTY] for an empty array or a value that is not an Array. Counter 0
        /// leaves out the ", " separator.
        /// </summary>
        private static void LogPrimitiveTypeArrayParameterValues(object parameterValue, string parameterName, StringBuilder parameterValueBuilder, int counter)
        {
            if (counter == 0)
            {
                if (parameterValue == null)
                {
                    parameterValueBuilder.Append(parameterName + "=[NULL]");
                }
                else
                {
                    Array valueArray = parameterValue as Array;
                    // Cast<object> boxes each element, so arrays of any element type share one
                    // formatting path.
                    object[] dataArray = valueArray != null ? valueArray.Cast<object>().ToArray() : null;
                    if (dataArray == null || dataArray.Length == 0)
                    {
                        parameterValueBuilder.Append(parameterName + "=[NULL_OR_EMPTY]");
                    }
                    else
                    {
                        var sb = GetArrayValues(dataArray);
                        parameterValueBuilder.Append(parameterName + @"='" + sb.ToString() + @"'");
                    }
                }
            }
            else
            {
                if (parameterValue == null)
                {
                    parameterValueBuilder.Append(@", " + parameterName + "=[NULL]");
                }
                else
                {
                    Array valueArray = parameterValue as Array;
                    object[] dataArray = valueArray != null ? valueArray.Cast<object>().ToArray() : null;
                    if (dataArray == null || dataArray.Length == 0)
                    {
                        parameterValueBuilder.Append(@", " + parameterName + "=[NULL_OR_EMPTY]");
                    }
                    else
                    {
                        var sb = GetArrayValues(dataArray);
                        parameterValueBuilder.Append(@", " + parameterName + @"='" + sb.ToString() + @"'");
                    }
                }
            }
        }

        /// <summary>
        /// Each element is followed by a comma, including the last, and null elements print as
        /// NULL: {1, null, 3} gives [1,NULL,3,].
        /// </summary>
        private static StringBuilder GetArrayValues(object[] data)
        {
            var sbArray = new StringBuilder();
            sbArray.Append("[");
            foreach (var item in data)
            {
                if (item == null)
                {
                    sbArray.Append("NULL,");
                }
                else
                {
                    sbArray.Append(item.ToString() + ",");
                }
            }
            sbArray.Append("]");
            return sbArray;
        }

        /// <summary>
        /// Null prints as name=NULL without quotes, which keeps it distinct from a string whose
        /// text is NULL, printed as name='NULL'.
        /// </summary>
        private static void LogPrimitiveTypeParameterValue(object parameterValue, string parameterName, StringBuilder parameterValueBuilder, int counter)
        {
            if (counter == 0)
            {
                if (parameterValue == null)
                {
                    parameterValueBuilder.Append(parameterName + "=NULL");
                }
                else
                {
                    parameterValueBuilder.Append(parameterName + "='" + parameterValue.ToString() + "'");
                }
            }
            else
            {
                if (parameterValue == null)
                {
                    parameterValueBuilder.Append(@", " + parameterName + "=NULL");
                }
                else
                {
                    parameterValueBuilder.Append(@", " + parameterName + "='" + parameterValue.ToString() + "'");
                }
            }
        }

        /// <summary>
        /// Records a new GUID, the method name, the whole parameterValues array and the names of
        /// the non-primitive parameters in PersistentErrorDumpStorage. It saves the store at once
        /// and returns the record so the caller can print its Identifier.
        /// </summary>
        private static PersistentErrorDumpStorage.MethodParamInfo SaveNonPrimitiveTypeValuesToMemoryDump(object[] parameterValues, MethodBase methodBase, List<string> nonPrimitiveTypeNames)
        {
            PersistentErrorDumpStorage.MethodParamInfo memInfoDataFactory = new PersistentErrorDumpStorage.MethodParamInfo();
            memInfoDataFactory.Identifier = Guid.NewGuid();
            memInfoDataFactory.MethodName = methodBase.Name;
            memInfoDataFactory.ParameterValues = parameterValues;
            memInfoDataFactory.ParameterNames = nonPrimitiveTypeNames;
            PersistentErrorDumpStorage.AddMethodParamInfo(memInfoDataFactory);
            PersistentErrorDumpStorage.Save();
            return memInfoDataFactory;
        }

        #endregion methods
    }
}
