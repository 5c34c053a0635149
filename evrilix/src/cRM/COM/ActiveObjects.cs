using System;
using System.Collections.Concurrent;
using System.Reflection;
using System.Runtime.InteropServices;

namespace evrilix.cRM.COM
{
	/// <summary>
	/// Takes the place of COM activation and the running object table, which are not to be had
	/// here: a ProgID names a class of the program whose ProgId attribute or full name fits, and
	/// running objects are registered under their ProgID. Script domains made by the engine share
	/// the table of the domain that made them.
	/// </summary>
	public sealed class ActiveObjects : MarshalByRefObject
	{
		internal static readonly string DomainDataName = typeof(ActiveObjects).FullName;
		private readonly ConcurrentDictionary<string, object> objects = new ConcurrentDictionary<string, object>(StringComparer.OrdinalIgnoreCase);

		public static ActiveObjects Table { get; } = AppDomain.CurrentDomain.GetData(DomainDataName) as ActiveObjects ?? new ActiveObjects();

		public override object InitializeLifetimeService()
		{
			return null;
		}

		public void Register(string progID, object runningObject)
		{
			objects[progID] = runningObject;
		}

		public void Revoke(string progID)
		{
			object removed;
			objects.TryRemove(progID, out removed);
		}

		/// <summary>
		/// Throws as COM does when nothing is registered (MK_E_UNAVAILABLE).
		/// </summary>
		public object Get(string progID)
		{
			object runningObject;
			if (!objects.TryGetValue(progID, out runningObject))
			{
				throw new COMException("Operation unavailable", unchecked((int)0x800401E3));
			}
			return runningObject;
		}

		public static object GetActiveObject(string progID)
		{
			return Table.Get(progID);
		}

		/// <summary>
		/// Returns null for a ProgID that no loaded class carries.
		/// </summary>
		public static Type GetTypeFromProgID(string progID)
		{
			foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				Type[] types;
				try
				{
					types = assembly.GetTypes();
				}
				catch (ReflectionTypeLoadException ex)
				{
					types = ex.Types;
				}
				foreach (Type type in types)
				{
					if (type != null && (type.FullName == progID || (type.GetCustomAttribute<ProgIdAttribute>(false)?.Value == progID)))
					{
						return type;
					}
				}
			}
			return null;
		}
	}
}
