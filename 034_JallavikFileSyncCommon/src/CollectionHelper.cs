/*
 * Removes repeated id/value pairs from two parallel string lists, keeping the first occurrence of
 * each pair in its original order, and reports the outcome in a NonDuplicateLists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
public static class CollectionHelper
    {public static NonDuplicateLists RemoveDuplicates(List<string> idCollection, List<string> valueCollection)
            {
               var result = new NonDuplicateLists();
               // The lists are paired by index, so lists of unequal length cannot be matched; they
               // come back unchanged with Success false.
               if (idCollection.Count != valueCollection.Count)
                 {
                     result.Success = false;
                     result.IdCollection = idCollection; 
                     result.ValueCollection = valueCollection;
                     return result;
                   }
                List<IdValuePair> matchedCollection = new List<IdValuePair>();
                for (int i = 0; i < idCollection.Count; i++)
                   {
                      // A pair counts as a duplicate only when both Id and Value match under
                      // case-sensitive ordinal string equality. The linear Exists scan makes the
                      // loop quadratic in list length. Example: ids [a, a, b] with values [1, 1,
                      // 1] give ids [a, b] and values [1, 1].
                      if (!matchedCollection.Exists(p => p.Id == idCollection[i] 
                      && p.Value == valueCollection[i]))
                         {
                           matchedCollection.Add(new IdValuePair
							 {
                                Id = idCollection[i],
                                Value = valueCollection[i]
                              });
                           }
                        }
               // Empty inputs leave Success at the constructor's false and the lists empty, so
               // false alone does not mean the lengths differed.
               if (matchedCollection.Count > 0)
                  {
                     result.Success = true;
                     result.IdCollection = matchedCollection.Select(p => p.Id).ToList();
                     result.ValueCollection = matchedCollection.Select(p => p.Value).ToList();
                 }
              return result;
          }

        [Serializable]
        [DataContract]
        public class NonDuplicateLists
            {
            
            [DataMember]
            public bool? Success { get; set; }
            [DataMember]
            public List<string> IdCollection { get; set; }
            [DataMember]
            public List<string> ValueCollection { get; set; }
            
            /// <summary>
            /// These defaults mean callers get empty lists rather than null ones on the paths that
            /// do not fill them.
            /// </summary>
            public NonDuplicateLists()
                 {
                    Success = false;
                    IdCollection = new List<string>();
                    ValueCollection = new List<string>();
                 }
         }
         [Serializable]
         [DataContract]
         public class IdValuePair
             {
               [DataMember]
               public string Id { get; set; }
               [DataMember]
               public string Value { get; set; }
          }

     }
}
