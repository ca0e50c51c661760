/*
 * Bundles what a key-code registration exchange carries: login credentials, the customer and
 * computer ids, the key code, a site-license flag, the resulting LicenseDetails and a
 * ServiceResponse.
 */
using System;
using System.Runtime.Serialization;
using JALRAREN.Data.Entities.Shared;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class KeyCodeRegistration
    {
        [DataMember()]
        public string Username { get; set; }
        
        [DataMember()]
        public string Password { get; set; }
        
        [DataMember()]
        public int CustomerId { get; set; }
        
        /// <summary>
        /// ComputerId is a string here but an int in Computer.ComputerId, so values must be
        /// converted when moving between the two.
        /// </summary>
        [DataMember()]
        public string ComputerId { get; set; }
        
        [DataMember()]
        public string KeyCode { get; set; }
        
        [DataMember()]
        public bool IsSiteLicense { get; set; }
        
        [DataMember()]
        public LicenseDetails LicenseDetails { get; set; }
        
        [DataMember()]
        public ServiceResponse ServiceResponse { get; set; }
        
        [DataMember()]
        public string EmailAddress { get; set; }
    }
}
