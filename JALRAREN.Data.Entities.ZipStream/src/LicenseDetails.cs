/*
 * Describes a customer's license state: registration and account status, trial and activation
 * dates, and the product. For each of three data sets (main, Canadian and tract) it also holds an
 * enable flag, a version, an update id and an update expiration. Two computed read-only properties
 * derive access rights from DatabaseUpdatesExpiration alone.
 */
using System;
using System.Runtime.Serialization;
using JALRAREN.Data.Entities.Shared;
using EntityProduct = JALRAREN.Data.Entities.Shared.Product;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class LicenseDetails
    {
        public LicenseDetails()
        {

        }

        /// <summary>
        /// Fills only the main database's update id and version. Every flag, the Canadian and tract
        /// fields, and all DateTime members keep their defaults, and a DateTime default is
        /// DateTime.MinValue.
        /// </summary>
        public LicenseDetails(int updateId, string versionNumber)
        {
            DatabaseUpdateId = updateId;
            DatabaseVersion = versionNumber;
        }

        [DataMember()]
        public bool IsRegistered { get; set; }
        
        [DataMember()]
        public int AccountStatusId { get; set; }
        
        [DataMember()]
        public string AccountStatus { get; set; }

        /// <summary>
        /// An unset DateTime reads as DateTime.MinValue rather than null, so an unset value and a
        /// very old date look the same.
        /// </summary>
        [DataMember()]
        public DateTime TrialStartDate { get; set; }
        
        [DataMember()]
        public DateTime TrialEndDate { get; set; }
        
        [DataMember()]
        public DateTime AccountActivationDate { get; set; }
        
        [DataMember()]
        public string ComputerId { get; set; }
        
        [DataMember()]
        public int CustomerId { get; set; }
        
        [DataMember()]
        public int ProductId { get; set; }

        /// <summary>
        /// Product uses the EntityProduct alias for the shared Product type. Nothing here keeps
        /// ProductId in step with Product.
        /// </summary>
        [DataMember()]
        public EntityProduct Product { get; set; }

        [DataMember()]
        public string ProductVersion { get; set; }

        [DataMember()]
        public bool PremiumDatabase { get; set; }

        [DataMember()]
        public string DatabaseVersion { get; set; }
        
        [DataMember()]
        public int DatabaseUpdateId { get; set; }
        
        [DataMember()]
        public int Quantity { get; set; }
        
        [DataMember()]
        public bool CanadianData { get; set; }
        
        [DataMember()]
        public string CanadianDataVersion { get; set; }
        
        [DataMember()]
        public int CanadianDatabaseUpdateId { get; set; }
        
        [DataMember()]
        public bool JALRARENTractData { get; set; }
        
        [DataMember()]
        public string JALRARENTractDataVersion { get; set; }
        
        [DataMember()]
        public int JALRARENTractDatabaseUpdateId { get; set; }
        
        [DataMember()]
        public bool BulkRadiusTemplate { get; set; }

        [DataMember()]
        public string DatabaseEncryptionKey { get; set; }

        [DataMember()]
        public DateTime DatabaseUpdatesExpiration { get; set; }

        [DataMember()]
        public DateTime CanadianUpdatesExpiration { get; set; }
        
        [DataMember()]
        public DateTime TractUpdatesExpiration { get; set; }

        [DataMember()]
        public bool HasMaptitude { get; set; }
        
        /// <summary>
        /// True when DatabaseUpdatesExpiration is on or after the fixed cutoff in the getter. The
        /// test is inclusive, so an expiration exactly at the cutoff's midnight counts. An unset
        /// expiration (DateTime.MinValue) gives false.
        /// </summary>
        [DataMember()]
        public bool HasAccessToHERE 
        { 
            get 
            { 
                return DatabaseUpdatesExpiration >= new DateTime(2020, 9, 1); 
            } 
        }

        /// <summary>
        /// Uses the same test as HasAccessToHERE but with a later cutoff, so any expiration that
        /// yields true here also yields true for HasAccessToHERE.
        /// </summary>
        [DataMember()]
        public bool HasAccessToGoogle
        {
            get
            {
                return DatabaseUpdatesExpiration >= new DateTime(2024, 10, 30);  
            }
        }
    }
}
