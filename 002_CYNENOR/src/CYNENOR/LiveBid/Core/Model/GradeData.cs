using System.Runtime.Serialization;

namespace CYNENOR.LiveBid.Core.Model
{
    /// <summary>
    /// One grade of the goods (Goods.Grades); the app reads none of its fields.
    /// </summary>
    [DataContract]
    public class GradeData
    {
    }
}
