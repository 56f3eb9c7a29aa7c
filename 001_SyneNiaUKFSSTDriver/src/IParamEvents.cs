using System.Runtime.InteropServices;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// COM event source of KFTrackParam; the parameter class raises no events.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IKFTrackParamEvents
    {
    }

    /// <summary>
    /// COM event source of UKFSSTParams; the parameter class raises no events.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IUKFSSTParamsEvents
    {
    }
}
