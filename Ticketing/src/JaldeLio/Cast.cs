using System;
using System.Collections;
using System.Collections.Generic;

namespace JaldeLio
{
	/// <summary>
	/// ActiveX casting methods for use by methods like setviewoptions
	/// </summary>
	public static class Cast
	{
	    /// <summary>
		/// Convert a TransCAD array to a .NET Hashtable
		/// </summary>
		public static Hashtable ToTable(object GisdkArray)
		{
			// A null or DBNull array gives null, not an empty table.
			if(IsNull(GisdkArray))
				return null;
			else
				return Connection.ArrayToTable(GisdkArray);
		}

		/// <summary>
		/// Converts a GISDK Options Array to a .NET Dictionary. Useful for setting properties like View options and using geodatabases.
		/// </summary>
		public static Dictionary<string, object> ToDictionary(object GisdkArray)
		{
			if (IsNull(GisdkArray))
				return null;
			// Anything that is not an object[] also gives null, not an exception.
			object[] arr = GisdkArray as object[];
			if (arr == null)
				return null;
			return new OptionsArray(arr).ToDictionary();
		}
		/// <summary>
		/// Convert a .NET Hashtable to a TransCAD array 
		/// </summary>
		public static object ToArray(Hashtable Table)
		{
			if(IsNull(Table))
				return null;
			else
				return Connection.TableToArray(Table);
		}


		/// <summary>
		/// Check for NULL GISDK references
		/// </summary>
		public static bool IsNull(object obj)
		{
			// COM calls can return DBNull as well as null for an empty value, so both count as
			// null here.
			if(obj == null)
				return true;
			if(Convert.IsDBNull(obj))
				return true;

			return false;
		}

	}
}
