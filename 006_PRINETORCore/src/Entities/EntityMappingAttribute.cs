using System;

namespace PRINETOR.Core.Entities {
    /// <summary>
    /// EntityMappingAttribute
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited=false, AllowMultiple=false)]
    public class EntityMappingAttribute : Attribute
    {
        /// <summary>
        /// TableMapping Property
        /// </summary>
        public string TableMapping
        {
            // Inherited is false, so a subclass of a mapped entity carries no mapping unless it
            // declares its own attribute.
            get;
            set;
        }

        /// <summary>
        /// EntityTypeName Property
        /// </summary>
        public string EntityTypeName
        {
            get;
            set;
        }
    }
}
