/*
 * Describes an account's product and three subscription periods (main database, Canadian and
 * tract) and derives display values from them. Only the computed properties carry [DataMember];
 * the plain auto-properties at the top do not, so DataContractSerializer writes the derived
 * results but not the inputs. Product-tier checks switch on the exact ProductName text. Each
 * expiry check feeds its matching time-remaining text, and both read DateTime.Now each time they
 * are accessed.
 */
using System;
using System.Runtime.Serialization;
using JALRAREN.Common.Extensions;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class ZipStreamAccountNEW
    {
        public int LegacyCustomerId { get; set; }
        public int AccountStatusTypeId { get; set; }
        public string AccountStatus { get; set; }
        public int ProductId { get; set; }
        public int UpdateId { get; set; }
        public string ProductName { get; set; }
        public string ProductCode { get; set; }
        public int Quantity { get; set; }
        public bool HasCanadianData { get; set; }
        public bool HasTractData { get; set; }
        public bool HasGeographicAnalysis { get; set; }
        public bool IsActive { get; set; }
        /// <summary>
        /// These expirations are DateTimeOffset values, unlike the DateTime expirations in
        /// LicenseDetails, so the subtractions below compare absolute instants.
        /// </summary>
        public DateTimeOffset DatabaseUpdatesExpiration { get; set; }
        public DateTimeOffset CanadianUpdatesExpiration { get; set; }
        public DateTimeOffset TractUpdatesExpiration { get; set; }
        public bool WasUpgradedFromClassic { get; set; }

        [DataMember()]
        public bool IsPremiumAccount
        {
            get
            {
                // Exact, case-sensitive match on ProductName. A null value or any other spelling
                // falls to the default case and gives false.
                switch (ProductName)
                {
                    case "Premium":
                    case "Premium ACS":
                    case "Population":
                    case "Demographics":
                        return true;

                    default:
                        return false;
                }
            }

        }

        [DataMember()]
        public bool AllowGeographicAnalysisTemplate
        {
            get
            {
                // Shares only "Premium" and "Premium ACS" with IsPremiumAccount. Its other two
                // names are not premium there, and Population and Demographics, which are premium,
                // are not allowed here.
                switch (ProductName)
                {
                    case "Premium":
                    case "Premium ACS":
                    case "Bing":
                    case "Basic":
                        return true;

                    default:
                        return false;
                }
            }
        }

        [DataMember()]
        public bool IsDatabaseSubscriptionExpired
        {
            get
            {
                // DateTime.Now converts implicitly to a DateTimeOffset at the local offset before
                // the subtraction. Days truncates toward zero, so 12 hours past expiry gives 0 and
                // 36 hours past gives -1. IsNegative decides from that whole-day value.
                return (DatabaseUpdatesExpiration - DateTime.Now).Days.IsNegative();
            }
        }

        [DataMember()]
        public string DatabaseSubscriptionTimeRemainingText 
        { 
            // The purchase date shown is the expiration moved back one year, converted to local
            // time, cut to the date and formatted with the current culture's short date pattern.
            get
            {
                if (IsDatabaseSubscriptionExpired) return "EXPIRED";

                // DateTime.Now is read again here, so it can be a moment later than the reading
                // taken in IsDatabaseSubscriptionExpired.
                TimeSpan timeRemaining = DatabaseUpdatesExpiration - DateTime.Now;
                
                // Under 30 whole days, the text shows rounded TotalDays: 5.6 days shows "6 days",
                // and the "s" is dropped only when the rounded value is 1. At 30 days or more it
                // shows Days / 30 with integer division, so 59 days reads "1 month" and 60 days
                // reads "2 months".
                if (timeRemaining.Days < 30)
                    return string.Format("You have <strong>{0} day{1}</strong> remaining on your application database subscription which you purchased on <strong>{2}</strong>.",
                        Math.Round(timeRemaining.TotalDays),
                        Math.Round(timeRemaining.TotalDays) == 1 ? "" : "s",
                        DatabaseUpdatesExpiration.AddYears(-1).LocalDateTime.Date.ToShortDateString());
                else
                    return string.Format("You have <strong>{0} month{1}</strong> remaining on your application database subscription which you purchased on <strong>{2}</strong>.",
                        (timeRemaining.Days / 30),
                        timeRemaining.Days / 30 == 1 ? "" : "s",
                        DatabaseUpdatesExpiration.AddYears(-1).LocalDateTime.Date.ToShortDateString());       
            }
        }

        [DataMember()]
        public bool IsCanadianSubscriptionExpired
        {
            get
            {
                // Same rule as IsDatabaseSubscriptionExpired, applied to
                // CanadianUpdatesExpiration.
                return (CanadianUpdatesExpiration - DateTime.Now).Days.IsNegative();
            }
        }

        [DataMember()]
        public string CanadianSubscriptionTimeRemainingText
        {
            get
            {
                // Same format and rounding as the database text, with Canadian wording.
                // CanadianUpdatesExpiration supplies both the remaining time and the purchase
                // date.
                if (IsCanadianSubscriptionExpired) return "EXPIRED";

                TimeSpan timeRemaining = CanadianUpdatesExpiration - DateTime.Now;

                if (timeRemaining.Days < 30)
                    return string.Format("You have <strong>{0} day{1}</strong> remaining on your canadian database subscription which you purchased on <strong>{2}</strong>.",
                        Math.Round(timeRemaining.TotalDays),
                        Math.Round(timeRemaining.TotalDays) == 1 ? "" : "s",
                        CanadianUpdatesExpiration.AddYears(-1).LocalDateTime.Date.ToShortDateString());
                else
                    return string.Format("You have <strong>{0} month{1}</strong> remaining on your canadian database subscription which you purchased on <strong>{2}</strong>.",
                        (timeRemaining.Days / 30),
                        timeRemaining.Days / 30 == 1 ? "" : "s",
                        CanadianUpdatesExpiration.AddYears(-1).LocalDateTime.Date.ToShortDateString());
            }
        }

        [DataMember()]
        public bool IsTractSubscriptionExpired
        {
            get
            {
                // Same rule as IsDatabaseSubscriptionExpired, applied to TractUpdatesExpiration.
                return (TractUpdatesExpiration - DateTime.Now).Days.IsNegative();
            }
        }

        [DataMember()]
        public string TractSubscriptionTimeRemainingText
        {
            get
            {
                // Same format and rounding as the database text, with tract wording.
                // TractUpdatesExpiration supplies both the remaining time and the purchase date.
                if (IsTractSubscriptionExpired) return "EXPIRED";

                TimeSpan timeRemaining = TractUpdatesExpiration - DateTime.Now;

                if (timeRemaining.Days < 30)
                    return string.Format("You have <strong>{0} day{1}</strong> remaining on your tract database subscription which you purchased on <strong>{2}</strong>.",
                        Math.Round(timeRemaining.TotalDays),
                        Math.Round(timeRemaining.TotalDays) == 1 ? "" : "s",
                        TractUpdatesExpiration.AddYears(-1).LocalDateTime.Date.ToShortDateString());
                else
                    return string.Format("You have <strong>{0} month{1}</strong> remaining on your tract database subscription which you purchased on <strong>{2}</strong>.",
                        (timeRemaining.Days / 30),
                        timeRemaining.Days / 30 == 1 ? "" : "s",
                        TractUpdatesExpiration.AddYears(-1).LocalDateTime.Date.ToShortDateString());
            }
        }
    }
}
