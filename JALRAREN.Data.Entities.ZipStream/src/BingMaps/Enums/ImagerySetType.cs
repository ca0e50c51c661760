using JALRAREN.Common;

namespace JALRAREN.Data.Entities.ZipStream.BingMaps.Enums
{
    /// <summary>
    /// Map styles. The add-in's style setting picks these by number (0 to 4), so the order is fixed.
    /// </summary>
    public enum ImagerySetType
    {
        [Name("Road")]
        Road,
        [Name("Aerial")]
        Aerial,
        [Name("CanvasDark")]
        CanvasDark,
        [Name("CanvasLight")]
        CanvasLight,
        [Name("AerialWithLabels")]
        AerialWithLabels
    }
}
