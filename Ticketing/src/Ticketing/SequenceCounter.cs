/*
 * Keeps named counters in a hashtable shared by all instances, with each access locked on the
 * type. Register sets the name and a ceiling of at least 1, and seeds the entry at 0. The value
 * methods then read or step that entry. When Register was skipped, they fall back to a resource
 * name and a ceiling of 10.
 */
namespace Ticketing { internal sealed class SequenceCounter { private string counterName ; private int maximum; private static System.Collections.Hashtable counters;    public SequenceCounter()    {       if ( counters == null )      {   counters = new System.Collections.Hashtable();      }     }     public bool    IsValid()      {     return   true;     }      public bool    Register( string name , int    max)  {  counterName = name;  maximum = max;  if ( maximum <= 1 )  {  maximum = 1;  }  lock ( typeof ( SequenceCounter ))  {  if ( counters == null )  {   counters = new System.Collections.Hashtable();  }  if ( counters . ContainsKey(counterName)  == false )  {   counters . Add(counterName,System.Convert.ToInt64(0));  }  } return   true; }

/// <summary>
/// Steps the value and stores it, wrapping past the ceiling to 1: with ceiling 3, a stored 3
/// becomes 4, then 1. A missing entry converts from null to 0, so it yields 1.
/// </summary>
public      int    NextValue()     {        int  value = 0;   if ( counterName  == null )  {   counterName    = StringResources.GetString(1);  }  if ( maximum  <= 0 )  {   maximum   = 10;  }  lock ( typeof ( SequenceCounter ))  {  value   = System.Convert.ToInt32( counters [ counterName ]);  value ++;  if ( value > maximum )  {  value = 1;  }  counters [ counterName ]=value;  }   return value; }


public      int    CurrentValue()     {        int  value = 0;   if ( counterName  == null )  {   counterName    = StringResources.GetString(1);  }  if ( maximum  <= 0 )  {   maximum   = 10;  }  lock ( typeof ( SequenceCounter ))  {  value   = System.Convert.ToInt32( counters [ counterName ]);  }   return value; }


/// <summary>
/// Returns what NextValue would return but stores 0, so the next step starts again at 1.
/// </summary>
public      int    AdvanceAndReset()     {        int  value = 0;   if ( counterName  == null )  {   counterName    = StringResources.GetString(1);  }  if ( maximum  <= 0 )  {   maximum   = 10;  }  lock ( typeof ( SequenceCounter ))  {  value   = System.Convert.ToInt32( counters [ counterName ]);  value ++;  if ( value > maximum )  {  value = 1;  }   counters [ counterName ]=  0;  }   return value; } } }
