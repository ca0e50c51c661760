/*
 * Holds a snapshot of connection and queue counters as a value type and renders it either as
 * newline-separated "name : value" text or as a tagged string. Both renderers read the same
 * fields, so a new field has to be added to each of them.
 */
using System;
using System.Text;

namespace JaldeLio
{
	/// <summary>
	/// Marks the struct for runtime serialization, which then covers all of its public fields.
	/// </summary>
	[Serializable()]
	public struct ConnectionStatus
	{
		public long MaxQueueSize;
		public long MaxConnections;
		public long NumConnections;
		public long MaxWaitSeconds;
		public bool LastConnection;
		public long LastWaitSeconds;
		public long LastQueueSize;
		/// <summary>
		/// StartTime is a double, unlike the long counters, and Convert.ToString formats it with
		/// the current culture, so the decimal separator can vary.
		/// </summary>
		public double StartTime;
		public int LastConnectionID;

		public override string ToString()
		{
			// The capacity of 128 is only a starting size; the builder grows once the appended
			// text exceeds it.
			StringBuilder strBuilder = new StringBuilder(128);
			// Fields are written in alphabetical order by name, not in declaration order, and
			// every label except the first is preceded by a newline.
			strBuilder.Append("LastConnection : ");
			strBuilder.Append(Convert.ToString(LastConnection));
			strBuilder.Append("\nLastConnectionID : ");
			strBuilder.Append(Convert.ToString(LastConnectionID));
			strBuilder.Append("\nLastQueueSize : ");
			strBuilder.Append(Convert.ToString(LastQueueSize));
			strBuilder.Append("\nLastWaitSeconds : ");
			strBuilder.Append(Convert.ToString(LastWaitSeconds));
			strBuilder.Append("\nMaxConnections : ");
			strBuilder.Append(Convert.ToString(MaxConnections));
			strBuilder.Append("\nMaxQueueSize : ");
			strBuilder.Append(Convert.ToString(MaxQueueSize));
			strBuilder.Append("\nMaxWaitSeconds : ");
			strBuilder.Append(Convert.ToString(MaxWaitSeconds));
			strBuilder.Append("\nNumConnections : ");
			strBuilder.Append(Convert.ToString(NumConnections));
			strBuilder.Append("\nStartTime : ");
			strBuilder.Append(Convert.ToString(StartTime));

			return strBuilder.ToString();
		}

		public string ToXML()
		{
			StringBuilder strBuilder = new StringBuilder(128);
			// An outer MaxQueueSize element encloses all the others, and the same "name : " labels
			// used by ToString sit between the field elements.
			strBuilder.Append("<MaxQueueSize>");
			// Each value is wrapped in an element named after its field; for example, a true
			// LastConnection gives "<LastConnection>True</LastConnection>".
			strBuilder.Append("<LastConnection>" + Convert.ToString(LastConnection) + "</LastConnection>");
			strBuilder.Append("\nLastConnectionID : ");
			strBuilder.Append("<LastConnectionID>" + Convert.ToString(LastConnectionID) + "</LastConnectionID>");
			strBuilder.Append("\nLastQueueSize : ");
			strBuilder.Append("<LastQueueSize>" + Convert.ToString(LastQueueSize) + "</LastQueueSize>");
			strBuilder.Append("\nLastWaitSeconds : ");
			strBuilder.Append("<LastWaitSeconds>" + Convert.ToString(LastWaitSeconds) + "</LastWaitSeconds>");
			strBuilder.Append("\nMaxConnections : ");
			strBuilder.Append("<MaxConnections>" + Convert.ToString(MaxConnections) + "</MaxConnections>");
			strBuilder.Append("\nMaxQueueSize : ");
			strBuilder.Append("<MaxQueueSize>" + Convert.ToString(MaxQueueSize) + "</MaxQueueSize>");
			strBuilder.Append("\nMaxWaitSeconds : ");
			strBuilder.Append("<MaxWaitSeconds>" + Convert.ToString(MaxWaitSeconds) + "</MaxWaitSeconds>");
			strBuilder.Append("\nNumConnections : ");
			strBuilder.Append("<NumConnections>" + Convert.ToString(NumConnections) + "</NumConnections>");
			strBuilder.Append("\nStartTime : ");
			strBuilder.Append("<StartTime>" + Convert.ToString(StartTime) + "</StartTime>");
			strBuilder.Append("</MaxQueueSize>");
			return strBuilder.ToString();
		}
	}
}
