using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.Shared
{
    /// <summary>
    /// A product a licence or order is for.
    /// </summary>
    [Serializable]
    [DataContract()]
    public class Product
    {
        [DataMember()]
        public int ProductId { get; set; }

        [DataMember()]
        public string ProductName { get; set; }

        [DataMember()]
        public string ProductCode { get; set; }
    }
}
