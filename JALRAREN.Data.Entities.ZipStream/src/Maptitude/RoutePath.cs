/*
 * Carries a routing result. Coords, Links, Stops, Value, Time, Distance and Cost are typed object,
 * so their shape depends on whoever fills them and readers must cast. ErrorMessage and MapFilePath
 * are plain strings.
 */
using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.ZipStream.Maptitude
{
    [Serializable]
    [DataContract()]
    public class RoutePath
    {
        public RoutePath()
        {

        }

        [DataMember()]
        public object Coords { get; set; }
        
        [DataMember()]
        public object Links { get; set; }
        
        [DataMember()]
        public object Stops { get; set; }
        
        [DataMember()]
        public object Value { get; set; }
        
        [DataMember()]
        public object Time { get; set; }
        
        [DataMember()]
        public object Distance { get; set; }
        
        [DataMember()]
        public string ErrorMessage { get; set; }
        
        [DataMember()]
        public object Cost { get; set; }
        
        [DataMember()]
        public string MapFilePath { get; set; }
    }
}
