/*
 * Callback shape carrying a result code and the integer identifier of a function.
 */
#pragma warning disable 1591
namespace OandM
{
	public delegate void SetResultEvent(int ResultCode, int FunctionId);
}
