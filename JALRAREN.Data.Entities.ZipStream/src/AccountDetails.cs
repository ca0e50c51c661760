/*
 * Carries a customer's contact and postal details as a plain data contract. It has thirteen string
 * properties, each marked [DataMember] so DataContractSerializer writes it, and the class is also
 * [Serializable] for runtime serialization. No member is checked or given a default, so any field
 * a caller does not set stays null.
 */
using System;
using System.Runtime.Serialization;
using JALRAREN.Data.Entities.Shared;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class AccountDetails
    {
        [DataMember()]
        public string Country { get; set; }
        
        [DataMember()]
        public string Email { get; set; }
        
        [DataMember()]
        public string FirstName { get; set; }
        
        [DataMember()]
        public string LastName { get; set; }
        
        [DataMember()]
        public string Company { get; set; }
        
        [DataMember()]
        public string Title { get; set; }
        
        [DataMember()]
        public string Address { get; set; }
        
        [DataMember()]
        public string Address2 { get; set; }
        
        [DataMember()]
        public string City { get; set; }
        
        [DataMember()]
        public string State { get; set; }
        
        /// <summary>
        /// Zipcode is a string, so leading zeros and postal formats with letters or spaces survive
        /// serialization unchanged.
        /// </summary>
        [DataMember()]
        public string Zipcode { get; set; }
        
        [DataMember()]
        public string Phone { get; set; }
        
        [DataMember()]
        public string Fax { get; set; }
    }
}
