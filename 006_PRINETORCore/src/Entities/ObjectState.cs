namespace PRINETOR.Core.Entities {
    /// <summary>
    /// ObjectState of Entity
    /// </summary>
    public enum ObjectState
    {
        /// <summary>
        /// Values start at 1, so a default of 0 matches no named state.
        /// </summary>
        Normal = 1,

        Added = 2,

        Modified = 3,

        Deleted = 4
    }
}
