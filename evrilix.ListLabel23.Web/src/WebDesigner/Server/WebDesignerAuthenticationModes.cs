/*
 * Authentication modes for the web designer, with explicit values 0 to 5.
 */
namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
	public enum WebDesignerAuthenticationModes
	{
		None = 0,
		Automatic = 1,
		Forms = 2,
		Windows = 3,
		AspNetIdentityOrOWIN = 4,
		CustomCookie = 5
	}
}
