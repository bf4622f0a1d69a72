/*
 * Turns object graphs into byte arrays and back, using either BinaryFormatter or
 * DataContractSerializer, and reads each graph back as T. A null graph becomes an empty array in
 * both serializers. The BinaryFormatter reader sends every type name in the stream through
 * RestrictedBinder, which resolves the name and refuses any type outside an allowed set, so a
 * stream that names other types fails with SerializationException. The two formats differ, so
 * bytes from Serialize must go to Deserialize and bytes from DCSerialize must go to DCDeserialize.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;


namespace Jallavik.FileSync.Common
{
    public static class BinaryObjectSerializer<T> where T : class
        {
          /// <summary>
          /// Maps each assembly name and type name that BinaryFormatter reads from the stream to a
          /// Type, and throws instead of returning a type that fails IsAllowed.
          /// </summary>
          private sealed class RestrictedBinder : SerializationBinder
             {
               public override Type BindToType(string assemblyName, string typeName)
                  {
                    // Passing false makes an unknown name give null instead of an exception, so
                    // the null check below turns both cases into the same "not allowed" error.
                    var type = Type.GetType(typeName + ", " + assemblyName, false);
                    if (type == null || !IsAllowed(type))
                       {
                         throw new SerializationException("Type is not allowed: " + typeName);
                       }
                    return type;
                  }

               /// <summary>
               /// Checks a type recursively. Example: Dictionary&lt;string, Action&gt; is refused
               /// because its generic argument Action is a delegate, while List&lt;string&gt;
               /// passes as a System.Collections.Generic type in the core library whose argument,
               /// String, is in namespace System.
               /// </summary>
               private static bool IsAllowed(Type type)
                  {
                    // Arrays, pointers and by-ref types are judged only by their element type, so
                    // an array passes exactly when its element type does.
                    if (type.HasElementType)
                       {
                         return IsAllowed(type.GetElementType());
                       }
                    // Delegates, and the holder type that carries them, are refused even where
                    // their assembly and namespace would pass.
                    if (typeof(Delegate).IsAssignableFrom(type) || (type.FullName ?? string.Empty).StartsWith("System.DelegateSerializationHolder", StringComparison.Ordinal))
                       {
                         return false;
                       }
                    var assemblyName = type.Assembly.GetName().Name;
                    // Enums and types from assemblies whose names begin with Jallavik or
                    // Microsoft.Synchronization skip the assembly and namespace test, but they
                    // still reach the generic-argument check.
                    if (!type.IsEnum && !assemblyName.StartsWith("Jallavik", StringComparison.Ordinal)
                        && !assemblyName.StartsWith("Microsoft.Synchronization", StringComparison.Ordinal))
                       {
                         var ns = type.Namespace ?? string.Empty;
                         // Any other type must live in the core library, Uri's assembly or
                         // DataSet's assembly, and must also sit in System, System.Globalization,
                         // System.Data or a System.Collections namespace; failing either condition
                         // refuses it.
                         if ((type.Assembly != typeof(object).Assembly && type.Assembly != typeof(Uri).Assembly && type.Assembly != typeof(System.Data.DataSet).Assembly)
                             || !(ns == "System" || ns == "System.Globalization" || ns == "System.Data" || ns.StartsWith("System.Collections", StringComparison.Ordinal)))
                            {
                              return false;
                            }
                       }
                    // Non-generic types have no arguments, so they pass here once the checks above
                    // hold.
                    foreach (var argument in type.GetGenericArguments())
                       {
                         if (!IsAllowed(argument))
                            {
                              return false;
                            }
                       }
                    return true;
                  }
             }

          /// <summary>
          /// A null graph becomes a zero-length array rather than a serialized null.
          /// </summary>
          public static byte[] Serialize(object graph)
             {
               if (graph == null)
                  {
                    return new byte[0];
                  }

                using (var memoryStream = new MemoryStream())
                    {
                        var binaryFormatter = new BinaryFormatter();
                        try
                            {
                                 binaryFormatter.Serialize(memoryStream, graph);
                                 // ToArray is taken inside the try, before the finally closes the
                                 // stream, though ToArray also works on a closed MemoryStream.
                                 return memoryStream.ToArray();
                             }
                       finally
                             {
                                 memoryStream.Close();
                                 memoryStream.Dispose();
                              }
                    }
            }

            public static T Deserialize(byte[] data)
             {
                using (var memoryStream = new MemoryStream(data))
                    {
                        var binaryFormatter = new BinaryFormatter();
                        // The binder must be set before Deserialize runs so that each type lookup
                        // in the stream goes through RestrictedBinder.
                        binaryFormatter.Binder = new RestrictedBinder();
                        try
                           {
                              if (memoryStream.CanSeek)
                                 {
                                    memoryStream.Position = 0;
                                 }
                                // The cast throws InvalidCastException if the root object in the
                                // stream is not a T, unlike DCDeserialize, which uses as.
                                return (T)binaryFormatter.Deserialize(memoryStream);
                           }
                       finally
                           {
                                 memoryStream.Close();
                                 memoryStream.Dispose();
                             }

                    }
             }

             public static byte[] DCSerialize(object graph)
                {
                    if (graph == null)
                       {
                          return new byte[0];
                        }
                    using (MemoryStream memoryStream = new MemoryStream())
                        {
                             // The serializer is built for the graph's runtime type, not for T, so
                             // a subclass instance is written under its own data contract.
                             var binaryFormatter = new DataContractSerializer(graph.GetType());
                             try
                                {
                                    binaryFormatter.WriteObject(memoryStream, graph);
                                    return memoryStream.ToArray();
                                }
                            finally
                                {
                                   memoryStream.Close();
                                   memoryStream.Dispose();
                                 }
                        }

                 }

             public static T DCDeserialize(byte[] data)
                {
                    using (MemoryStream memoryStream = new MemoryStream(data))
                        {
                            var binaryFormatter = new DataContractSerializer(typeof(T));
                            try
                               {
                                  if (memoryStream.CanSeek)
                                     {
                                        memoryStream.Position = 0;
                                     }
                               // Using as makes a root object that is not a T come back as null
                               // instead of raising a cast exception.
                               return binaryFormatter.ReadObject(memoryStream) as T;
                              }
                            finally
                             {
                                memoryStream.Close();
                                memoryStream.Dispose();
                              }
                       }
                }
        }
}
