using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.Shared
{
    /// <summary>
    /// The buyer of an order.
    /// </summary>
    [Serializable]
    [DataContract()]
    public class Customer
    {
        [DataMember()]
        public int CustomerId { get; set; }

        [DataMember()]
        public string Email { get; set; }
    }
}
