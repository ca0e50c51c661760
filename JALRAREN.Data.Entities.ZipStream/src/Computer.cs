/*
 * Data contract for one registered computer: its own id, the CustomerId that ties it to a customer
 * record, a name, a key code and an IP address.
 */
using System;
using System.Runtime.Serialization;


namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class Computer
    {
        [DataMember()]
        public int ComputerId { get; set; }
        
        [DataMember()]
        public int CustomerId { get; set; }
        
        [DataMember()]
        public string ComputerName { get; set; }
        
        [DataMember()]
        public string KeyCode { get; set; }
        
        [DataMember()]
        public string IpAddress { get; set; }
        
        /// <summary>
        /// InUse is an int, not a bool; this class defines no meaning for its values.
        /// </summary>
        [DataMember()]
        public int InUse { get; set; }
    }
}
