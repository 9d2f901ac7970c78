/*
 * Base type for persisted entities that adds audit columns (who and which program created or last
 * updated the row, and when) on top of the state tracking in SelfTrackingBase. Creating an
 * instance first runs the SelfTrackingBase constructor, which sets ObjectState to Added, then
 * stamps both dates with the current local time. The audit properties are plain virtual wrappers
 * over private fields and do not call OnValueChanged, so assigning them leaves ObjectState
 * unchanged. IService requires its TEntity to derive from this type and have a parameterless
 * constructor.
 */
using System;
using PRINETOR.Core;
using PRINETOR.Core.Entities;

namespace PRINETOR.Core.Entities {
    /// <summary>
    /// The Entity Base Class
    /// </summary>
    [Serializable]
    public class EntityBase : SelfTrackingBase
    {
        private string createdBy;
        /// <summary>
        /// Nullable so a date can be cleared or left unset, even though the constructor fills both.
        /// </summary>
        private DateTime? createdDate;
        private string updatedBy;
        private DateTime? updatedDate;
        private string createdProgram;
        private string updatedProgram;

        /// <summary>
        /// The EntityBase's constructor method
        /// </summary>
        public EntityBase() {
            // Two separate DateTime.Now reads, so the created and updated stamps can differ by a
            // few ticks.
            this.CreatedDate = DateTime.Now;
            this.UpdatedDate = DateTime.Now;
        }

        /// <summary>
        /// The CreatedBy property
        /// </summary>
        public virtual string CreatedBy
        {
            get
            {
                return createdBy;
            }
            set
            {
                createdBy = value;
            }
        }

        /// <summary>
        /// The CreatedDate property
        /// </summary>
        public virtual DateTime? CreatedDate
        {
            get
            {
                return createdDate;
            }
            set
            {
                createdDate = value;
            }
        }

        /// <summary>
        /// The UpdatedBy property
        /// </summary>
        public virtual string UpdatedBy
        {
            get
            {
                return updatedBy;
            }
            set
            {
                updatedBy = value;
            }
        }

        /// <summary>
        /// The UpdatedDate property
        /// </summary>
        public virtual DateTime? UpdatedDate
        {
            get
            {
                return updatedDate;
            }
            set
            {
                updatedDate = value;
            }
        }

        /// <summary>
        /// The CreatedProgram property
        /// </summary>
        public virtual string CreatedProgram
        {
            get
            {
                return createdProgram;
            }
            set
            {
                createdProgram = value;
            }
        }

        /// <summary>
        /// The UpdatedProgram property
        /// </summary>
        public virtual string UpdatedProgram
        {
            get
            {
                return updatedProgram;
            }
            set
            {
                updatedProgram = value;
            }
        }

        /// <summary>
        /// The ObjectState property for self tracking
        /// </summary>
        [EntityScalarProperty(PersistenceIgnorance = true)]
        public override ObjectState ObjectState
        {
            // Reads and writes go straight to the base property; the override only carries the
            // attribute marking ObjectState with PersistenceIgnorance set.
            get
            {
                return base.ObjectState;
            }
            set
            {
                base.ObjectState = value;
            }
        }
    }
}
