/*
 * Callback shape carrying a result code and an array of OpModeDef entries.
 */
#pragma warning disable 1591
namespace OandM
{
	public delegate void NightModeEvent(int ResultCode, OpModeDef[] modes);
}
