/*
 * Gives access to a table's data, header, group header, group footer and footer line collections.
 * Each collection is fetched and initialized on first access, then cached in a field, so later
 * reads return the same instance. Only Data lets an LL_UnknownProperty_Exception through; the
 * others return null when the object has no such collection.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyTableLines : DomItem
	{
		internal PropertyTableLines(DomItem item)
				: base(item.Parent, item.Handle) { }

		/// <summary>
		/// Lazily filled caches, one per collection; null means the collection has not been fetched
		/// yet.
		/// </summary>
		private CollectionTableLinesData		dataLineCollection;
        private CollectionTableLinesHeader		headerLineCollection;
        private CollectionTableLinesGroupHeader	groupHeaderLineCollection;
        private CollectionTableLinesGroupFooter	groupFooterLineCollection;
        private CollectionTableLinesFooter		footerLineCollection;

		public CollectionTableLinesData Data
		{	
			get	
			{
				// The first read fetches "Data" and calls InitializeList once; without this null
				// check every access would rebuild the list.
				if (dataLineCollection == null) 
				{
					dataLineCollection = new CollectionTableLinesData(GetObject("Data", true));
					dataLineCollection.InitializeList();
				}
				return dataLineCollection;
			}
		}

		public CollectionTableLinesHeader Header
		{	
			get	
			{
				// If "Header" is unknown, the field stays null and null is returned, so each later
				// access tries the lookup again.
				try
				{
					if (headerLineCollection == null) 
					{
						headerLineCollection = new CollectionTableLinesHeader(GetObject("Header", true));
						headerLineCollection.InitializeList();
					}
					return headerLineCollection;
				}
				catch(LL_UnknownProperty_Exception )
				{
					return null;
				}
			}
		}

		public CollectionTableLinesGroupHeader GroupHeader
		{	
			get	
			{
				try
				{
					if (groupHeaderLineCollection == null) 
					{
						groupHeaderLineCollection = new CollectionTableLinesGroupHeader(GetObject("GroupHeader", true));
						groupHeaderLineCollection.InitializeList();
					}
					return groupHeaderLineCollection;
				}
				catch(LL_UnknownProperty_Exception )
				{
					return null;
				}
			}
		}

		public CollectionTableLinesGroupFooter GroupFooter
		{	
			get	
			{
				try
				{
					if (groupFooterLineCollection == null) 
					{
						groupFooterLineCollection = new CollectionTableLinesGroupFooter(GetObject("GroupFooter", true));
						groupFooterLineCollection.InitializeList();
					}
					return groupFooterLineCollection;
				}
				catch(LL_UnknownProperty_Exception )
				{
					return null;
				}
			}
		}

		public CollectionTableLinesFooter Footer
		{	
			get	
			{
				try
				{
					if (footerLineCollection == null) 
					{
						footerLineCollection = new CollectionTableLinesFooter(GetObject("Footer", true));
						footerLineCollection.InitializeList();
					}
					return footerLineCollection;
				}
				catch(LL_UnknownProperty_Exception )
				{
					return null;
				}
			}
		}
	
	}
}
