/*
 * Holds a ticket's number and its time of day in seconds. It measures the seconds between two
 * tickets across midnight, builds two text forms from resource strings, and orders tickets with
 * the latest stamp first.
 */
using System;
using System.Runtime.Remoting.Messaging;
using Remote;
namespace Remote
{
	[Serializable()]
	internal class Ticket: IComparable
	{
		public int   ID;
		public double   TimeStamp;
		
		public Ticket    ()
		{
			
		}
		public void      Initialize( int id, double timeStamp )
		{
			ID = id;
			TimeStamp = timeStamp;
		}
		/// <summary>
		/// Both stamps are seconds since midnight. A negative gap means end passed midnight, so a
		/// day is added: start 86390 and end 10 give 10 + 86400 - 86390 = 20.
		/// </summary>
		public static double GetElapsedSeconds( Ticket start, Ticket end )
		{
			double elapsed = end . TimeStamp  - start . TimeStamp;
			if ( elapsed < 0.0 )
			{
				elapsed = end . TimeStamp + 86400.0 - start . TimeStamp;
			}
			return elapsed;
		}

		public string     ToDisplayString()
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder (48);
			builder . Append ( Ticketing.StringResources.GetString(75) ).Append(ID).Append (Ticketing.StringResources.GetString(100)).Append (TimeStamp).Append(Ticketing.StringResources.GetString(127));
			return builder . ToString();
			
		}
		public string    Describe()
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder (48);
			builder . Append (Ticketing.StringResources.GetString(136)).Append(ID).Append(Ticketing.StringResources.GetString(100)).Append (TimeStamp).Append(Ticketing.StringResources.GetString(161));
			return builder . ToString();
			
		}

		/// <summary>
		/// Later stamps sort first, and equal stamps sort by higher ID first. With this at 10 and
		/// other at 20, the gap is 20 - 10 &gt; 0, so the result is 1. A non-Ticket argument throws
		/// on the cast.
		/// </summary>
		public int       CompareTo(object other)
		{
			double difference = 0.0;
			if ( ((Ticket) other ). ID  == ID && ((Ticket) other ). TimeStamp  == TimeStamp)
			{
				return 0;
			}
			difference = ((Ticket) other ). TimeStamp  - TimeStamp;
			if ( difference == 0 )
			{
				difference = ((Ticket) other ). ID - ID ;
			}
			if ( difference > 0.0 )
			{
				return 1;
			}
            return -1;
		}
	}
}
