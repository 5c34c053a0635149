/*
 * Concrete x-axis form of PropertyCategoryAxis that adds no members of its own.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyCategoryAxisX : PropertyCategoryAxis
	{
		internal PropertyCategoryAxisX(DomItem item) : base (item) {}
	}
}
