/*
 * Data contract that carries an error message string through WCF serialization.
 */
using System.ServiceModel;
using System.Runtime.Serialization;

namespace ALRATO.Security
{
    [DataContract]
    public class SecurityServiceException 
    {
        [DataMember]
        public string Message { get; set; }
    }
}
