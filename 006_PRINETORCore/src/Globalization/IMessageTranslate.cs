namespace PRINETOR.Core.Globalization {
    /// <summary>
    /// The interface for Message Translate
    /// </summary>
    public interface IMessageTranslate
    {
        /// <summary>
        /// To get alert message by specific LinID
        /// </summary>
        /// <param name="type">The type property</param>
        /// <param name="id">The id property</param>
        /// <param name="linID">The linID property</param>
        /// <returns>Returns alert message specific by LinID</returns>
        string GetAlertMessage(string type, string id, string linID);
    }
}
