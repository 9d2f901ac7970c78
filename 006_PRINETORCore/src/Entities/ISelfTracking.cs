using System;
using System.ComponentModel;

namespace PRINETOR.Core.Entities {
    /// <summary>
    /// interface for self tracking entity
    /// </summary>
    /// <remarks>
    /// This interface inherits INotifyPropertyChanged from System.ComponentModel <br/>
    /// so that the framework can enable Object Binding.
    /// </remarks>
    public interface ISelfTracking : INotifyPropertyChanged
    {
        /// <summary>
        /// Implementers move this through the ObjectState values; INotifyPropertyChanged lets bound
        /// views see changes.
        /// </summary>
        ObjectState ObjectState { get; set; }

        void OnValueChanged();

        /// <summary>
        /// Marks the entity for removal rather than removing it.
        /// </summary>
        void OnDeleted();
    }
}
