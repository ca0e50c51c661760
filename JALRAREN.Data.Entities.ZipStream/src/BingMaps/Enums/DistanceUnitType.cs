/*
 * Distance units; GetName() gives their short texts, mi and km.
 */
using JALRAREN.Common;

namespace JALRAREN.Data.Entities.ZipStream.BingMaps.Enums
{
    public enum DistanceUnitType
    {
        [Name("mi")]
        Miles,
        [Name("km")]
        Km
    }
}
