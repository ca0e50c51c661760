/*
 * Groups the four parts of a purchase: the shared Product, Customer and Payment entities, plus the
 * LicenseDetails that go with them. The four-argument constructor only stores the references it is
 * given, and the parameterless one leaves all four null.
 */
using System;
using System.Runtime.Serialization;
using EntityProduct = JALRAREN.Data.Entities.Shared.Product;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class NewOrder
    {
        public NewOrder()
        {

        }

        public NewOrder(JALRAREN.Data.Entities.Shared.Product product, JALRAREN.Data.Entities.Shared.Customer customer, JALRAREN.Data.Entities.Shared.Payment payment, LicenseDetails licenseDetails)
        {
            Product = product;
            Customer = customer;
            Payment = payment;
            LicenseDetails = licenseDetails;
        }

        [DataMember()]
        public EntityProduct Product { get; set; }

        [DataMember()]
        public JALRAREN.Data.Entities.Shared.Customer Customer { get; set; }

        [DataMember()]
        public JALRAREN.Data.Entities.Shared.Payment Payment { get; set; }

        [DataMember()]
        public LicenseDetails LicenseDetails { get; set; }
    }
}
