using System.Windows.Forms;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// An event raised when the calling function wants the windows forms user
    /// interface state changed to a waiting state and becomes disabled.
    /// </summary>
	public delegate void AddLayerHandler();
}
