/*
 * Wraps a late-bound user collection, exposing its count, its group names, the current user and
 * lookups by index or name as User wrappers, and forwarding a directory sync call. Like the other
 * wrappers, it hands the object to a Finalizer and registers in ObjectRefList.Instance when built.
 */
using System;
using System.Diagnostics;
using System.Reflection;

namespace evrilix.cRM.COM
{
	public class Users : IDisposable
	{
	    private object users = null;
	    private evrilix.cRM.COM.Finalizer finalizer;

		public Users(object users)
		{
			this.users = users;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.users);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating Users!");
		}

		~Users()
		{
			Dispose();
		}

		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Users!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}

		public bool IsNull()
		{
			return users == null;
		}

		public long Count 
		{
			get 
			{
				return Int64.Parse(users.GetType().InvokeMember("Count",  BindingFlags.GetProperty , null, users , null).ToString());
			}
		}

		public string GroupNames 
		{
			get 
			{
				return users.GetType().InvokeMember("GroupNames",  BindingFlags.GetProperty , null, users , null).ToString();
			}
		}

		public evrilix.cRM.COM.User CurrentUser
		{
			get 
			{
				object user; 
				// Called as a no-argument method; each read builds a new User wrapper around
				// whatever is returned, or yields null.
				user = users.GetType().InvokeMember("CurrentUser",  BindingFlags.InvokeMethod , null, users , null); 
				if (user != null)
				return new User(user);
				return null;
			}
		}

		
		public evrilix.cRM.COM.User Item( long index )
		{
			object[] args = {index};
			object comUser;
			comUser = users.GetType().InvokeMember("Item",  BindingFlags.InvokeMethod , null, users , args);
			// Starts as null so that a null result from Item passes through unchanged; otherwise
			// the returned object is wrapped.
			evrilix.cRM.COM.User user = null;
			if (comUser != null)
			user = new User(comUser);
			return user;
		}

		public evrilix.cRM.COM.User ItemByName( string ViewName )
		{
			object[] args = {ViewName};
			object user;
			user =  users.GetType().InvokeMember("ItemByName",  BindingFlags.InvokeMethod , null, users , args );
			if (user != null)
			return new User(user);
			return null;
		}

		public long SyncWithActiveDirectory()
		{
			// The result of the call is parsed from its text into a long, so a returned 4 becomes
			// 4L, and non-numeric text throws FormatException.
			return Int64.Parse(users.GetType().InvokeMember("SyncWithActiveDirectory",  BindingFlags.InvokeMethod , null, users , null).ToString());
		}
	}
}
