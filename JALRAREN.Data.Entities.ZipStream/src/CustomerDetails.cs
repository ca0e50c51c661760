/*
 * Data contract describing what one customer owns: account status as both an id and a text, the
 * product as an id, name, code and key, a licensed Quantity, and three bool flags for optional
 * data sets. Nothing here keeps each id in step with its matching text, so whoever fills the
 * object must set both.
 */
using System;
using System.Runtime.Serialization;
using JALRAREN.Data.Entities.Shared;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class CustomerDetails
    {
        [DataMember()]
        public int CustomerId {get; set;}
        
        [DataMember()]
        public int AccountStatusID {get; set;}

        [DataMember()]
        public string AccountStatus {get; set;}
        
        [DataMember()]
        public int ProductID {get; set;}
        
        [DataMember()]
        public string ProductName { get; set; }

        [DataMember()]
        public string ProductCode { get; set; }

        [DataMember()]
        public string ProductKey {get; set;}
        
        [DataMember()]
        public int Quantity {get; set;}
        
        [DataMember()]
        public bool CanadianData { get; set; }
        
        [DataMember()]
        public bool JALRARENTractData { get; set; }
        
        [DataMember()]
        public bool BulkRadiusTemplate { get; set; }
    }
}
