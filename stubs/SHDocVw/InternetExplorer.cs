// Stand-in for the SHDocVw interop type (Internet Explorer automation), which is not to be had here:
// only the type that WebElement.IE casts to. No browser is behind it.
namespace SHDocVw
{
    public interface InternetExplorer
    {
    }
}
