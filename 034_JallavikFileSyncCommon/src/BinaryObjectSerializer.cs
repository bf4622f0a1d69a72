using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;


namespace Jallavik.FileSync.Common
{
    public static class BinaryObjectSerializer<T> where T : class
        {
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
                        try
                           {
                              if (memoryStream.CanSeek)
                                 {
                                    memoryStream.Position = 0;
                                 }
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
