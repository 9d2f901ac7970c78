using System;
using System.ComponentModel;

namespace PRINETOR.Core.Entities {
    /// <summary>
    /// Implements interface for the self tracking base class
    /// </summary>
    /// <remarks>
    /// This base class is to provide auto-tracking for any modification.
    /// </remarks>
    [Serializable]
    public class SelfTrackingBase : ISelfTracking
    {
        /// <summary>
        /// The propertyChanged event
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Plain auto-property: setting it raises no PropertyChanged event.
        /// </summary>
        public virtual ObjectState ObjectState { get; set; }

        /// <summary>
        /// Constructor of the base class
        /// </summary>
        /// <remarks>
        /// Default state is Added.
        /// </remarks>
        public SelfTrackingBase()
        {
            // A new entity counts as Added, so the parameterless path treats it as a row to
            // insert.
            this.ObjectState = ObjectState.Added;
        }

        /// <summary>
        /// Constructor of SelfTrackingEntity class
        /// </summary>
        /// <param name="objectState">Object state of entity</param>
        public SelfTrackingBase(ObjectState objectState) {
            this.ObjectState = objectState;
        }

        /// <summary>
        /// The method to be called when a property value has changed. 
        /// Includes setting initializing, and setting up object for tracking.
        /// </summary>
        public virtual void OnValueChanged()
        {
            // Only Normal moves to Modified; Added stays Added so a new row is still inserted, and
            // Deleted is never undone by a later edit.
            if (this.ObjectState == PRINETOR.Core.Entities.ObjectState.Normal)
            {
                this.ObjectState = PRINETOR.Core.Entities.ObjectState.Modified;
            }
        }

        /// <summary>
        /// The method to be called when the entity was deleted.
        /// </summary>
        public virtual void OnDeleted()
        {
            // Set from any state, so deleting an Added entity also yields Deleted.
            this.ObjectState = PRINETOR.Core.Entities.ObjectState.Deleted;
        }
    }
}
