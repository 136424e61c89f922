/*
 * Callback shape carrying a result code, an extension number and a name string.
 */
#pragma warning disable 1591
namespace OandM
{
	public delegate void ExtNameEvent(int ResultCode, string extNo, string name);
}
