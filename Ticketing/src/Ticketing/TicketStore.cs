/*
 * Keeps named ticket lists in static tables shared by every instance, and pairs each list with a
 * counter that numbers issued tickets. Open must run first. It binds the instance to the list for
 * its name, creating the list and a zero counter on first use, so instances opened with the same
 * name share one list. Table changes lock the type and list access locks the list's SyncRoot;
 * where both are taken, the type lock comes first. Lookups match by reference, since Ticket does
 * not override Equals.
 */
using System;
using System.Collections;
using Remote;
namespace Ticketing { internal sealed class TicketStore
	{
	private string storeName;
		private ArrayList tickets;
		private static Hashtable ticketLists;
		private static Hashtable counters;
	public  TicketStore()
		{
			if ( ticketLists == null )
			{
				ticketLists = new Hashtable();
			}
			if ( counters == null )
			{
				counters = new Hashtable();
			}
		}
		
		public bool    Open( string name )
		{
			storeName   = name;
			lock (typeof(TicketStore))
			{
				if ( ticketLists == null )
				{
					ticketLists = new Hashtable();
				}
				if ( counters == null )
				{
					counters = new Hashtable();
				}
                if ( ticketLists . ContainsKey(storeName)  == false )
                {
                    tickets = new ArrayList(16);
                    ticketLists . Add (storeName,tickets);
                    counters . Add (storeName,Convert.ToInt64(0));
                }
                else
                {
                    tickets = ticketLists[storeName] as ArrayList;
                }
			}
			return true;
		}
		public bool    IsReady()
		{
			return true;
		}
		/// <summary>
		/// IDs start at 1 for each store name and rise by one. The stamp is seconds since midnight,
		/// the form GetElapsedSeconds expects.
		/// </summary>
		public Ticket  Issue()
		{
			Ticket ticket  = new Ticket();
			int   counter = 0;
			lock (typeof(TicketStore))
			{
				counter  = Convert.ToInt32(counters[storeName]);
				counter ++;
				counters[storeName] = counter;
				ticket . ID = counter;
				ticket . TimeStamp = DateTime.Now.TimeOfDay.TotalSeconds;
				lock ( tickets . SyncRoot)
				{
					tickets . Add(ticket);
				}
			}			
		
			return ticket;
		}
		/// <summary>
		/// Returns the first position of this reference, which is earlier than the end if the
		/// reference was already listed.
		/// </summary>
		public int     AddTicket( Ticket item )
		{
			int index  = 0;
			lock ( tickets . SyncRoot)
			{
				tickets . Add(item);
				index  = tickets.IndexOf (item  );
			}
			return index ;
		}
		/// <summary>
		/// Returns the removed position, or -1 when the reference is absent.
		/// </summary>
		public int     RemoveTicket( Ticket item )
		{
			int index  = -1;
			lock ( tickets.SyncRoot )
			{
				index = tickets.IndexOf (item  );
				if ( index  >= 0 )
				{
					tickets.Remove (item);
				}
			}
			return index ;
		}
		public int     IndexOfTicket( Ticket item )
		{
			int index  = 0;
			lock ( tickets . SyncRoot)
			{
				index = tickets.IndexOf (item  );
			}
			return index ;
		}
		
		public Ticket  GetTicket( int position )
		{
			Ticket ticket  = null;
			if ( position   >= 0 )
			{
				lock ( tickets . SyncRoot)
				{
					if ( position   < tickets . Count )
					{
						ticket  = tickets[ position  ] as Ticket;
					}
				}
			}
			return ticket ;
		}
		/// <summary>
		/// Returns the displaced ticket. A bad position or a null replacement returns null and
		/// changes nothing.
		/// </summary>
		public Ticket  ReplaceTicket( int position, Ticket replacement )
		{
			Ticket ticket  = null;
			if ( position   >= 0 & replacement  != null )
			{
				lock ( tickets . SyncRoot)
				{
					if ( position   < tickets . Count )
					{
						ticket  = tickets[ position  ] as Ticket;
						tickets[ position  ] = replacement;
					}
				}
			}
			return ticket ;
		}
		public int     GetCount()
		{
			int index  = 0;
			lock ( tickets . SyncRoot)
			{
				index  = tickets.Count;
			}
			return index ;
		}
		
		public Ticket  GetFirstTicket()
		{
			Ticket ticket  = null;
			lock ( tickets . SyncRoot)
			{
				if ( tickets . Count > 0 )
				{
					ticket  = tickets[0] as Ticket;
				}
			}
			return ticket ;
		}
		
		/// <summary>
		/// An empty store yields null rather than an empty array, so DescribeAll,
		/// DescribeWithHeader and RemoveExpired test for null.
		/// </summary>
		public Array   ToArray()
		{
            Array snapshot = null;
			lock ( tickets . SyncRoot)
			{
				if ( tickets . Count > 0 )
				{
					snapshot = Array.CreateInstance(typeof(Ticket),tickets . Count );
					tickets . CopyTo (snapshot);
				}
			}
			return snapshot;
		}
		public string  DescribeAll()
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder(64);
			Array items = ToArray ();

			int i = 0; int lbnd = 0 ; int ubnd = 0;

			if ( items == null )
			{
				builder . Append(StringResources.GetString(20));
				return builder . ToString();
			}
			lbnd = items . GetLowerBound(0);
			ubnd = items . GetUpperBound(0);
			// The snapshot comes from Array.CreateInstance, so it is zero-based and non-empty
			// here, and this test holds.
			if ( ubnd >= lbnd && lbnd >= 0)
			{
				for ( i = lbnd ; i <= ubnd ; i ++)
				{
					builder . Append('\t' ).Append((items . GetValue(i) as Ticket). Describe()).Append(Environment.NewLine);
					
				}
			}
			
			return builder . ToString();
		}
		public string  DescribeWithHeader()
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder(64);
			Array items = ToArray ();

			int i = 0; int lbnd = 0 ; int ubnd = 0;
			builder . Append(StringResources.GetString(35)).Append(Environment.NewLine );

			if ( items == null )
			{
				builder . Append(StringResources.GetString(54));
				return builder . ToString();
			}
			lbnd = items . GetLowerBound(0);
			ubnd = items . GetUpperBound(0);
			if ( ubnd >= lbnd && lbnd >= 0)
			{
				for ( i = lbnd ; i <= ubnd ; i ++)
				{
					builder . Append('\t' ).Append((items . GetValue(i) as Ticket). ToDisplayString()).Append(Environment.NewLine);
					
				}
			}
            // The closing text is appended both here and on the empty path above.
            builder.Append(StringResources.GetString(54));

            return builder . ToString();
		}
		/// <summary>
		/// A listed reference gets a fresh stamp in place. Otherwise a new ticket with the same ID
		/// and the current time is appended, and that new ticket is returned instead of the
		/// argument.
		/// </summary>
		public object  Touch( Ticket item  )
		{
			int index  = 0;
			Ticket ticket = null;
			lock ( tickets . SyncRoot)
			{
				index  = tickets.IndexOf (item  );

				if ( index  >= 0 )
				{
					(tickets[ index ] as Ticket). TimeStamp  = DateTime.Now.TimeOfDay.TotalSeconds;
					ticket  = tickets[ index ] as Ticket;
				}
				else
				{
					ticket = new Ticket();
					ticket.ID  = item . ID ;
					ticket.TimeStamp  = DateTime.Now.TimeOfDay.TotalSeconds;
                    tickets . Add(ticket);
				}
			}
			return ticket  ;
		}
		
		/// <summary>
		/// Returns the tickets held before clearing and resets the counter, so the next Issue hands
		/// out ID 1. The nested ToArray enters SyncRoot again, which Monitor locks allow.
		/// </summary>
		public Array   ClearAll()
		{
            Array snapshot = null;
            lock (typeof(TicketStore))
			{
				lock ( tickets . SyncRoot)
				{
					snapshot  = ToArray ();
					tickets . Clear ();
				}
				counters[storeName] =  0;
			}
			return snapshot;
		}
		
		/// <summary>
		/// A timeout of zero or less clears everything. Otherwise each snapshot ticket older than
		/// the timeout is removed: stamp 100, now 160 and timeout 30 give 60 &gt; 30. The result is
		/// the whole snapshot, including kept tickets, or null when nothing was removed.
		/// </summary>
		public Array   RemoveExpired( double timeout )
		{ 
			Ticket now  = new Ticket();
			Ticket empty = new Ticket();
			Array items = null;

       
			int   i = 0; int lbnd = 0 ; int ubnd = 0;
			int cnt = 0 ;
			
			empty . ID = 0;
			empty . TimeStamp = 0.0;
			if ( timeout   <= 0.0 )
			{
				return ClearAll ();
			} 
			
			now . TimeStamp = DateTime.Now.TimeOfDay.TotalSeconds;
			items = ToArray ();
			
			if ( items == null )
			{
				return null;
			} 
			lbnd = items . GetLowerBound(0);
			ubnd = items . GetUpperBound(0);
			if ( ubnd >= lbnd && lbnd >= 0)
			{
				for ( i = lbnd ; i <= ubnd ; i ++)
				{
					if ( Ticket .  GetElapsedSeconds (items . GetValue(i) as Ticket, now) >  timeout  )
					{	
						// If another caller removed the ticket first, its slot becomes a
						// placeholder with ID 0 and stamp 0.
						if(RemoveTicket(items . GetValue(i) as Ticket) >= 0)
						cnt ++;
						else {
						items . SetValue(empty,i);}
					}
				}
			}                 
			if(cnt>0)
			return  items;
			return null;
		}
	}
}
