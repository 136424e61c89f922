/*
 * Callback shape carrying a result code, an extension string and an integer mode.
 */
#pragma warning disable 1591
namespace OandM
{	
	public delegate void DndEvent(int ResultCode, string ext, int mode);
}
