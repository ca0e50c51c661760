/*
 * Writes a RouteWayPoint as JSON through Newtonsoft.Json, and only in that direction, since
 * reading is refused. Address and LatLng are each written only when non-null, so a waypoint with
 * neither becomes an empty object.
 */
using JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;

public class RouteWayPointConverter : JsonConverter
{
    public override bool CanConvert(Type objectType)
    {
        return (objectType == typeof(RouteWayPoint));
    }

    public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
    {
        // Any attempt to deserialize a RouteWayPoint through this converter throws, so it can only
        // be used for writing.
        throw new NotSupportedException();
    }

    public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
    {
        RouteWayPoint wp = (RouteWayPoint)value;
        writer.WriteStartObject();
        if (wp.Address != null)
        {
            writer.WritePropertyName("address");
            writer.WriteValue(wp.Address);
        }
        if (wp.LatLng != null)
        {
            writer.WritePropertyName("location");
            // The coordinates nest two objects deep, for example
            // {"location":{"latLng":{"latitude":30.2,"longitude":-97.7}}}.
            writer.WriteStartObject();
            writer.WritePropertyName("latLng");
            writer.WriteStartObject();
            writer.WritePropertyName("latitude");
            writer.WriteValue(wp.LatLng.Latitude);
            writer.WritePropertyName("longitude");
            writer.WriteValue(wp.LatLng.Longitude);
            writer.WriteEndObject();
            writer.WriteEndObject();
        }
        writer.WriteEndObject();
    }
}
