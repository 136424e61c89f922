/*
 * Success is 1, not 0, so a zero result is not success. The error values fall into ranges grouped
 * by hundreds.
 */
#pragma warning disable 1591
namespace OandM
{
    /// <summary>
    /// Delegates pass ResultCode as int, so cast it to this enum before comparing.
    /// </summary>
    public enum OMErrorCodes
    {
        Success = 1,
        ParamSetting = 100,
        ParamRange = 101,
        NotFound = 200,
        Timeout = 201,
        NotLogin = 202,
        Over = 203,
        ProtocolVersion = 204,
        Destination = 205,
        CygnusVersion = 206,
        Authority = 300,
        Reject = 400,
        Server = 800,
        ApiInside = 900
    }
}
