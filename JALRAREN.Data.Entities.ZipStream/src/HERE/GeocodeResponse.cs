namespace JALRAREN.Data.Entities.ZipStream.HERE
{
    /// <summary>
    /// The first geocode result flattened to text, as the client returns and caches it.
    /// </summary>
    public class GeocodeResponse
    {
        public string BestMatch { get; set; }
        public string Latitude { get; set; }
        public string Longitude { get; set; }
        public string Street { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
        public string County { get; set; }
        public string District { get; set; }
        public string Country { get; set; }
        public string Confidence { get; set; }
    }
}
