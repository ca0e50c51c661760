using JALRAREN.Common;

namespace JALRAREN.Data.Entities.ZipStream.BingMaps.Enums
{
    /// <summary>
    /// Whether a transit date and time is when to leave or when to arrive.
    /// </summary>
    public enum TransitTimeType
    {
        [Name("Departure")]
        Departure,
        [Name("Arrival")]
        ArrivedBy
    }
}
