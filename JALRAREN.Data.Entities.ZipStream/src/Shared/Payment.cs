using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.Shared
{
    /// <summary>
    /// The payment made for an order.
    /// </summary>
    [Serializable]
    [DataContract()]
    public class Payment
    {
        [DataMember()]
        public decimal Amount { get; set; }

        [DataMember()]
        public DateTime PaymentDate { get; set; }
    }
}
