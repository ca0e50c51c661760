namespace JALRAREN.ZipStream.Utilities.AddressParser
{
    /// <summary>
    /// The parts of a one-line US address. A part not found is an empty string.
    /// </summary>
    public class AddressParseResult
    {
        public string StreetLine { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
    }
}
