using System;

namespace evrilix.ListLabel23.Repository
{
	/// <summary>
	/// A class that can parse repository item descriptor strings.
	/// Provides access to the repository item descriptor's attributes.
	/// </summary>
	/// <threadsafety static="true" instance="false"/>
	public class RepositoryItemDescriptor
	{
		/// <summary>
		/// The native descriptor object. Every attribute read and write goes through it, and each
		/// return code is passed to LLException.CheckReturn.
		/// </summary>
		private readonly ILlRepositoryItemDescriptor _coreObject;

		/// <summary>
		/// Private, so instances are created only by LoadFromDescriptorString.
		/// </summary>
		private RepositoryItemDescriptor(ILlRepositoryItemDescriptor coreObject)
		{
			_coreObject = coreObject;
		}

		/// <summary>
		/// Loads and parses a serialized repository item descriptor string.
		/// </summary>
		/// <param name="descriptor">The repository item descriptor string to parse.</param>
		/// <returns>The structured <c>RepositoryItemDescriptor</c> object,
		/// pointing to all the attributes that the given repository item descriptor string contained in a structured way.</returns>
		public static RepositoryItemDescriptor LoadFromDescriptorString(string descriptor)
		{
			// The string is parsed by the native layer. This class does no format checks of its
			// own.
			var comObject = LlCore.LlRepositoryCreateItemFromBLOB(descriptor);
			return new RepositoryItemDescriptor(comObject);
		}

		/// <summary>
		/// Gets the type of the repository item.
		/// </summary>
		/// <value>The type of the repository item.</value>
		public string Type
		{
			get
			{
				object ret = null;
                LLException.CheckReturn(_coreObject.GetItemType(out ret));
				// A null out value is returned as null, while a non-string value would throw
				// InvalidCastException. The other getters here behave the same way.
				return ((string)ret);
			}
		}

		/// <summary>
		/// Sets the repository item's descriptor <c>UIName</c> attribute.
		/// </summary>
		/// <param name="lcid">The user culture identifier for which to set the <c>UIName</c> attribute.</param>
		/// <param name="name">The new <c>UIName</c> attribute value.</param>
		public void SetUIName(int lcid, string name)
		{
            LLException.CheckReturn(_coreObject.SetUIDescription(lcid, name));
		}

		/// <summary>
		/// Gets the repository item's descriptor <c>UIName</c> attribute value
		/// for the requested user locale.
		/// </summary>
		/// <param name="lcid">The user culture identifier to get the descriptor's <c>UIName</c> attribute value for.</param>
		/// <returns>The value of the <c>UIName</c> attribute, or <c>null</c> if no description is available.</returns>
		public string GetUIName(int lcid)
		{
			object ret = null;
            LLException.CheckReturn(_coreObject.GetUIDescription(lcid, out ret));
			return ((string)ret);
		}

		/// <summary>
		/// Removes the <c>UIName</c> attribute from this repository item descriptor.
		/// </summary>
		public void ClearUINames()
		{
			// Culture 0 addresses every culture, following SetItemUIName's convention, and the
			// null name removes the value.
			SetUIName(0, null);
		}

		/// <summary>
		/// Serializes this instance back into a repository item descriptor BLOB.
		/// </summary>
		/// <returns>The serialized repository item descriptor BLOB.</returns>
		public string SerializeToString()
		{
			object ret = null;
            LLException.CheckReturn(_coreObject.GetBLOB(out ret));
			return ((string)ret);
		}

		/// <summary>
		/// Gets the ID value of the parent repository item, or <c>null</c> if this
		/// descriptor does not point to a parent item.
		/// </summary>
		/// <returns>The repository item ID.</returns>
		public string GetParentId()
		{
			object ret = null;
            LLException.CheckReturn(_coreObject.GetParentId(out ret));
			return ((string)ret);
		}
	}
}
