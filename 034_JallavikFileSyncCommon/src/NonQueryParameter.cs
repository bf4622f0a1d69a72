/*
 * Carries the input for a stored procedure: the operation, the name of the connection string and a
 * data entity of type T.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    #region NonQueryStoredProc
    [Serializable]
    [DataContract]
    public class NonQueryParameter<T> where T: new()
        {
         public NonQueryParameter()
            {
             // Constructing T here keeps DataSourceEntity from being null by default; for
             // SampleBulkInsertEntity this also builds its column schema.
             DataSourceEntity = new T();
            }

            [DataMember]
            public NonQueryOperation OperationValue { get; set; }
            [DataMember]
            public T DataSourceEntity { get; set; }
            [DataMember]
            public string ConnectionStringName { get; set; }
        }
    #endregion
}
