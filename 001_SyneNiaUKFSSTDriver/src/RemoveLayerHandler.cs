namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// An event raised when the calling function wants the windows forms user
    /// interface state returned from the waiting state.
    /// </summary>
	public delegate void RemoveLayerHandler();
}
