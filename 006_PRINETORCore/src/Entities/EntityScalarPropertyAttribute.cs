using System;
using System.Data;

namespace PRINETOR.Core.Entities {
    /// <summary>
    /// EntityScalarPropertyAttribute
    /// </summary>
    /// <remarks>
    /// The Attribute of property in the TEntity class.
    /// </remarks>
    [AttributeUsage(AttributeTargets.Property, Inherited=false, AllowMultiple=true)]
    public class EntityScalarPropertyAttribute : Attribute
    {
        /// <summary>
        /// -1 is the default when no DbType is given; Insert and Update default to true, so a
        /// property takes part in both statements unless turned off.
        /// </summary>
        private int dbType = -1;
        private bool insert = true;
        private bool update = true;
        
        /// <summary>
        /// EntityKey Property
        /// </summary>
        public bool EntityKey
        {
            // AllowMultiple is true but Inherited is false, so an override must repeat the
            // attribute or lose it.
            get;
            set;
        }

        /// <summary>
        /// The nullable property
        /// </summary>
        public bool Nullable
        {
            get;
            set;
        }

        /// <summary>
        /// The identity key property
        /// </summary>
        public bool IdentityKey
        {
            get;
            set;
        }

        /// <summary>
        /// The PersistenceIgnorance property
        /// </summary>
        public bool PersistenceIgnorance
        {
            get;
            set;
        }

        /// <summary>
        /// The DbType property
        /// </summary>
        public int DbType
        {
            get
            {
                return dbType;
            }
            set
            {
                dbType = value;
            }
        }

        /// <summary>
        /// The parameter of insert property
        /// </summary>
        public bool Insert
        {
            get
            {
                return insert;
            }
            set
            {
                insert = value;
            }
        }

        /// <summary>
        /// The parameter of update property
        /// </summary>
        public bool Update
        {
            get
            {
                return update;
            }
            set
            {
                update = value;
            }
        }
    }
}
