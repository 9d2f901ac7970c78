/*
 * Reports whether a sequence repeats an element, stopping when HashSet.Add first returns false.
 */
using System.Collections.Generic;
using System.Linq;

namespace PRINETOR.Core
{
    public static class LINQExtension
    {
        public static bool AreAnyDuplicates<T>(this IEnumerable<T> list)
        {
            var hashset = new HashSet<T>();
            return list.Any(e => !hashset.Add(e));
        }
    }
}
