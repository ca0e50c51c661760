/*
 * Travel modes; each member's GetName() text equals its own name, capitalized.
 */
using JALRAREN.Common;

namespace JALRAREN.Data.Entities.ZipStream.BingMaps.Enums
{
    public enum TravelModeType
    {
        [Name("Driving")]
        Driving,
        [Name("Walking")]
        Walking,
        [Name("Transit")]
        Transit
    }
}
