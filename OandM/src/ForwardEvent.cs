/*
 * Callback shape carrying a result code, an extension string and ForwardDef entries.
 */
#pragma warning disable 1591
namespace OandM
{
	public delegate void ForwardEvent(int ResultCode, string ext, ForwardDef[] fwdItems);
}
