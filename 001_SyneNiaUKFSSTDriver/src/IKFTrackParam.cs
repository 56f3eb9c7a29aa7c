using System;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// This has the same shape as the ProcessAbortedCB event.
    /// </summary>
    public delegate void ProcessAbortedHandler();

    /// <summary>
    /// This interface represents a kftrack parameter.
    /// </summary>
    public interface IKFTrackParam
    {
        /// <summary>
        /// This method will set all of the values of this parameter to their default values.
        /// </summary>
        void SetDefaults();

        /// <summary>
        /// Each <see cref="KFilterParam"/> may persist itselof to an xml file
        /// </summary>
        /// <param name="fileName">A <see cref="System.String"/> that represents the path where 
        /// the xml file should be written to.</param>
        void SaveToXML(string fileName);

        /// <summary>
        /// VarFlag and DerivativePenalty follow the rules KFTrackDatFileMaker uses when it writes
        /// the dat file.
        /// </summary>
        int NumParams { get; set; }

        bool Converges { get; set; }

        double NegLogLike { get; set; }

        double MaxGradComp { get; set; }

        bool FixLast { get; set; }

        /// <summary>
        /// The order of the active switches U, V, D, BX, BY, SX, SY matches the digits of the mpt
        /// file name.
        /// </summary>
        bool UActive { get; set; }

        bool VActive { get; set; }

        bool DActive { get; set; }

        bool BXActive { get; set; }

        bool BYActive { get; set; }

        bool SXActive { get; set; }

        bool SYActive { get; set; }

        bool A0Active { get; set; }

        bool B0Active { get; set; }

        double U { get; set; }

        double V { get; set; }

        double D { get; set; }

        double BX { get; set; }

        double BY { get; set; }

        double SX { get; set; }

        double SY { get; set; }

        double A0 { get; set; }

        double B0 { get; set; }

        double UStdDev { get; set; }

        double VStdDev { get; set; }

        double DStdDev { get; set; }

        double BXStdDev { get; set; }

        double BYStdDev { get; set; }

        double SXStdDev { get; set; }

        double SYStdDev { get; set; }

        double A0StdDev { get; set; }

        double B0StdDev { get; set; }

        /// <summary>
        /// VarFlag takes the values 0 to 3. Any other value makes the dat file writer throw.
        /// </summary>
        int VarFlag { get; set; }

        /// <summary>
        /// This is written to the dat file only when VarFlag is 2.
        /// </summary>
        double DerivativePenalty { get; set; }

        bool VScaleActive { get; set; }

        double VScale { get; set; }

        double VScaleStdDev { get; set; }
    }
}
