using System.Xml; 
using System.Xml.Serialization; 
using System.IO; 
using System.Runtime.InteropServices;

namespace JaldeLio
{
	/// <summary>
	/// Class for serializing and deserializing the Map Parameters
	/// </summary>
	[XmlRoot(Namespace = "http://www.caliper.com/xmlns/map", ElementName = "map")]
	[ComVisible(false)]
	public class MapParameters
	{

		#region member variables

		/// <summary>
		/// Name of the Application that created this map
		/// </summary>
		[XmlAttribute]
		public string application;

		/// <summary>
		/// File name of the map that created this file
		/// </summary>
		[XmlAttribute]
		public string file;

		/// <summary>
		/// Map Scope
		/// </summary>
		[XmlAttribute]
		public string scope;

		/// <summary>
		/// Map height in ground units
		/// </summary>
		[XmlAttribute]
		public string height;

		/// <summary>
		/// Map width in ground units
		/// </summary>
		[XmlAttribute]
		public string width;

		/// <summary>
		/// Distance units of Height / width
		/// </summary>
		[XmlAttribute]
		public string units;

		/// <summary>
		/// Map layer name
		/// </summary>
		[XmlAttribute]
		public string layer;

		/// <summary>
		/// Map field name
		/// </summary>
		[XmlAttribute]
		public string field;

		/// <summary>
		/// Field value.
		/// </summary>
		[XmlAttribute]
		public string value;

		/// <summary>
		/// Map Corners coordinates.  Usually from GetMapCentroid()
		/// </summary>
		[XmlAttribute]
		public string corners;

		/// <summary>
		/// Defenition of the Projection Coordinate System. Usually from GetMapProjection("PCS")
		/// </summary>
		[XmlAttribute]
		public string projParams;

		/// <summary>
		/// Projection's name. Usually from GetMapProjection("Name")
		/// </summary>
		[XmlAttribute]
		public string projName;

		/// <summary>
		/// Copyright of the GDB covering the map.
		/// </summary>
		[XmlAttribute]
		public string copyright;

		#endregion

		#region constructors

		/// <summary>
		/// Default constructor
		/// </summary>
		public MapParameters()
		{
		}

		/// <summary>
		/// Create a MapParameters class from a specified XML file
		/// </summary>
		/// <param name="XMLFileName">Name of file to deserialize</param>
		public MapParameters(string XMLFileName)
		{
			// The instance cannot be filled by the serializer directly, so a temporary copy is
			// read and its fields are copied over one by one.
			MapParameters tempParams = Deserialize(XMLFileName);

			// Every serialized field must be listed here; a field added to the class but not
			// copied stays null after loading from a file.
			application = tempParams.application;
			copyright = tempParams.copyright;
			corners = tempParams.corners;
			file = tempParams.file;
			height = tempParams.height;
			projName = tempParams.projName;
			projParams = tempParams.projParams;
			scope = tempParams.scope;
			units = tempParams.units;
			width = tempParams.width;
			layer = tempParams.layer;
			field = tempParams.field;
			value = tempParams.value;
		}
		#endregion

		#region methods

		/// <summary>
		/// Deserialize a map info XML file
		/// </summary>
		/// <param name="XMLFileName">Name of file to deserialize</param>
		/// <returns>Map Paramters</returns>
		public static MapParameters Deserialize(string XMLFileName)
		{
			// XmlSerializer needs the public parameterless constructor above to create the
			// instance it fills.
			XmlSerializer serializer = new XmlSerializer(typeof(MapParameters));
			MapParameters readParams;

			// StreamReader throws if the file does not exist, so a missing file surfaces as an
			// exception, not a null result.
			StreamReader reader = new StreamReader(XMLFileName);
			// The root element must be "map" in the declared namespace, or Deserialize throws an
			// InvalidOperationException.
			readParams = (MapParameters)serializer.Deserialize(reader);
			reader.Close();

			return readParams;
		}

		/// <summary>
		/// Serialize the MapParameters class to an XML file
		/// </summary>
		/// <param name="XMLFileName">Name of file to create</param>
		public bool Serialize(string XMLFileName)
		{

			// A new serializer is built on every call; no instance is cached between calls.
			XmlSerializer serializer = new XmlSerializer(typeof(MapParameters));

			// StreamWriter overwrites an existing file and writes UTF-8 text.
			StreamWriter writer = new StreamWriter(XMLFileName);
			serializer.Serialize(writer, this);
			writer.Close();

			// The method returns true whenever it returns at all; any failure comes back as an
			// exception.
			return true;
		}
		#endregion
	}
}
