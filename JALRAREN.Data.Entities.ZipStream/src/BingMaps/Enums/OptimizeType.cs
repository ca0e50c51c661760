/*
 * Three options; GetName() gives distance, time or timeWithTraffic, in lower camel case.
 */
using JALRAREN.Common;

namespace JALRAREN.Data.Entities.ZipStream.BingMaps.Enums
{
    public enum OptimizeType
    {
        [Name("distance")]
        Distance,
        [Name("time")]
        Time,
        [Name("timeWithTraffic")]
        TimeWithTraffic
    }
}
