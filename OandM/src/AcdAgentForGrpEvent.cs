/*
 * Callback shape carrying a result code, an extension string and its AcdModeDef entries.
 */
#pragma warning disable 1591
namespace OandM
{
	public delegate void AcdAgentForGrpEvent(int ResultCode, string ext, AcdModeDef[] items);
}
