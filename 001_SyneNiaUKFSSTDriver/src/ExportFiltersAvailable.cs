namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// The filters that KFilterCOMClass can run and export.
    /// </summary>
    public enum ExportFiltersAvailable
    {
        UKFSST,
        KFTrack
    }
}
