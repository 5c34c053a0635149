/*
 * Selects a CDN option (Inherited, JQuery or Google) with explicit values 0 to 2.
 */
namespace evrilix.ListLabel23.Web
{
	public enum CDNType
	{
		Inherited = 0,
		JQuery = 1,
		Google = 2
	}
}
