namespace PRINETOR.Core.Globalization {
    /// <summary>
    /// The interface for Translator
    /// </summary>
    public interface ITranslator
    {
        /// <summary>
        /// To get messeage by specific type
        /// </summary>
        /// <param name="programCode">The programCode property</param>
        /// <param name="objectID">The objectID property</param>
        /// <param name="linID">The linID property</param>
        /// <returns>Returns message</returns>
        string GetMessage(string programCode, string objectID, string linID);
    }
}
