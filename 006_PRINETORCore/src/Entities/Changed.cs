using System;

namespace PRINETOR.Core.Entities {
    /// <summary>
    /// The Changed Class
    /// </summary>
    public class Changed
    {
        /// <summary>
        /// The HasChanged property
        /// </summary>
        public bool HasChanged
        {
            // Holds one property's change: its name and type with the values before and after.
            get;
            set;
        }

        /// <summary>
        /// The PropertyName property
        /// </summary>
        public string PropertyName
        {
            get;
            set;
        }

        /// <summary>
        /// The PropertyType property
        /// </summary>
        public Type PropertyType
        {
            get;
            set;
        }

        /// <summary>
        /// The OldValue property
        /// </summary>
        public object OldValue
        {
            // Both values are plain objects, so value types arrive boxed and either one may be
            // null.
            get;
            set;
        }

        /// <summary>
        /// The NewValue property
        /// </summary>
        public object NewValue
        {
            get;
            set;
        }
    }
}
