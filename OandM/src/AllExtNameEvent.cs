/*
 * Callback shape carrying a result code and an array of AllExtNamesDef records.
 */
#pragma warning disable 1591
namespace OandM
{
	public delegate void AllExtNameEvent(int ResultCode, AllExtNamesDef[] items);
}
