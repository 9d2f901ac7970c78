/*
 * Detects which properties differ between two instances of a type, and filters self-tracking
 * entities by state. The first GetChanged compares values by reflection and yields a Changed
 * record per difference; the second is a plain filter on ObjectState.
 */
using PRINETOR.Core.Entities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace PRINETOR.Core
{
    public static class ObjectChangedTrackingExtension
    {
        /// <summary>
        /// As an iterator, it throws MissingMemberException for a filter matching no property only
        /// once enumeration starts. Names in trackingProperties must match exactly.
        /// </summary>
        public static IEnumerable<Changed> GetChanged<T>(this T modifiedObject, T originalObject, params string[] trackingProperties)
                    where T : new()
        {
            IList<PropertyInfo> properties = typeof(T).GetProperties().ToList();

            //filter just the specific properties
            if (trackingProperties.Length > 0)
                properties = properties.Where(p => trackingProperties.Contains(p.Name)).ToList();

            if (properties.Count == 0) throw new MissingMemberException();

            foreach (var property in properties)
            {
                object originalValue = property.GetValue(originalObject, null);
                object modifiedValue = property.GetValue(modifiedObject, null);
                Type type = property.PropertyType;

                // Strings differing only in case, such as "abc" and "ABC", count as unchanged; a
                // non-null value becoming null counts as changed, and two nulls as unchanged.
                if (originalValue != null && originalValue.Equals(modifiedValue) == false)
                {
                    if (type == typeof(string) && originalValue != null && modifiedValue != null && string.Equals(originalValue.ToString(), modifiedValue.ToString(), StringComparison.OrdinalIgnoreCase))
                    { /* ignore case sensitive compare */}
                    else
                        yield return new Changed { PropertyName = property.Name, PropertyType = type, HasChanged = true, OldValue = originalValue, NewValue = modifiedValue };
                }
                else if (originalValue == null && modifiedValue != null) // Case update from NULL to other
                    yield return new Changed { PropertyName = property.Name, PropertyType = type, HasChanged = true, OldValue = originalValue, NewValue = modifiedValue };
            }
        }

        public static IEnumerable<T> GetChanged<T>(this IEnumerable<T> list, ObjectState objectState) where T : SelfTrackingBase
        {
            // This check runs at call time, while the Where filter itself is deferred.
            if (list == null)
                throw new NullReferenceException();

            return list.Where(i => i.ObjectState == objectState);
        }
    }
}
