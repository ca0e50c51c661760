/*
 * Records a customer's licensing in flat form. ComputerIds, KeyCodes and the four
 * Purchased...Updates members are single strings rather than lists, so several values would have
 * to share one string in a format this class does not define. It also holds the quantity,
 * subscription flags and start dates for the main and Canadian data, plus flags for tract data and
 * the bulk radius template.
 */
using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class ZipStreamCustomer
    {
        [DataMember()]
        public int CustomerId { get; set; }

        [DataMember()]
        public string ComputerIds { get; set; }

        [DataMember()]
        public string KeyCodes { get; set; }

        [DataMember()]
        public int ProductID { get; set; }

        [DataMember()]
        public string PurchasedDataUpdates { get; set; }

        [DataMember()]
        public string PurchasedCanadianDataUpdates { get; set; }

        [DataMember()]
        public string PurchasedJALRARENTractDataUpdates { get; set; }

        [DataMember()]
        public string PurchasedBulkRadiusTemplateDataUpdates { get; set; }

        [DataMember()]
        public int Quantity { get; set; }

        [DataMember()]
        public bool DataSubscription { get; set; }

        /// <summary>
        /// Start dates are DateTime values, so an unset one reads as DateTime.MinValue. Only the
        /// main and Canadian subscriptions have start dates here.
        /// </summary>
        [DataMember()]
        public DateTime SubscriptionStartDate { get; set; }

        [DataMember()]
        public bool CanadianData { get; set; }

        [DataMember()]
        public bool CanadianDataSubscription { get; set; }

        [DataMember()]
        public DateTime CanadianSubscriptionStartDate { get; set; }

        [DataMember()]
        public bool JALRARENTractData { get; set; }

        [DataMember()]
        public bool BulkRadiusTemplate { get; set; }
    }
}
