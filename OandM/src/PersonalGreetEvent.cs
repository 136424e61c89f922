/*
 * Callback shape carrying a result code, an extension string and an integer message value.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void PersonalGreetEvent(int ResultCode, string ext, int msg);
}
