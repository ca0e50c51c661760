using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.Shared
{
    /// <summary>
    /// The outcome a service reports for a request.
    /// </summary>
    [Serializable]
    [DataContract()]
    public class ServiceResponse
    {
        [DataMember()]
        public bool Success { get; set; }

        [DataMember()]
        public string Message { get; set; }
    }
}
