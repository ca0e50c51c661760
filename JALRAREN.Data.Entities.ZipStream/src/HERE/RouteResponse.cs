/*
 * Holds one route's start and end, its travel distance and duration, lists of actions and
 * pass-through elements, and an encoded polyline string.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.ZipStream.HERE
{
    public class RouteResponse
    {
        [DataMember()]
        public string RouteStart { get; set; }

        [DataMember()]
        public string RouteEnd { get; set; }

        [DataMember()]
        public double TravelDistance { get; set; }

        [DataMember()]
        public double TravelDuration { get; set; }

        [DataMember()]
        public List<ActionElement> Actions { get; set; }

        [DataMember()]
        public List<PassthroughElement> PassThrough { get; set; }

        [DataMember()]
        public string Polyline { get; set; }

        public RouteResponse()
        {

        }

        /// <summary>
        /// Takes ints but stores them in double properties, so RouteResponse(1500, 90) gives
        /// TravelDistance 1500.0 and TravelDuration 90.0. The lists and strings stay null.
        /// </summary>
        public RouteResponse(int travelDistance, int travelDuration)
        {
            TravelDistance = travelDistance;
            TravelDuration = travelDuration;
        }
    }
}
