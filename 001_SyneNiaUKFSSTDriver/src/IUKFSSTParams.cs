using System;
using log4net;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// This interface represents a set of input/output parameters for the UKFSST
    /// filter.
    /// </summary>
    public interface IUKFSSTParams
    {
        /// <summary>
        /// This method will set all of the values of this parameter to their default values.
        /// </summary>
        void SetDefaults();

        /// <summary>
        /// A method used to persist this filter parameter to an xml file.
        /// </summary>
        /// <param name="fileName">A <see cref="System.String"/> that represents the path where 
        /// the xml file should be written to.</param>
        void SaveToXML(string fileName);

        /// <summary>
        /// The number of parameters that won't be converging. A sum of all other
        /// type of parameters that are present.
        /// </summary>
        int NumParams { get; set; }

        /// <summary>
        /// Whether or not the parameter converged to a wonderful answer, as opposed 
        /// to crunching forever trying to find one. If the parameter fails to 
        /// converge you could try multiple times.
        /// </summary>
        bool Converges { get; set; }

        /// <summary>
        /// Natural log of the likelihood of this config.
        /// </summary>
        double NegLogLike { get; set; }

        /// <summary>
        /// Maximum componement of the gradient
        /// </summary>
        double MaxGradComp { get; set; }
        
        /// <summary>
        /// Whether the last location is to be fixed (true) at the available values.
        /// </summary>
        bool FixLast { get;set;  }
        
        /// <summary>
        /// These switches follow the same U, V, D, BX, BY, SX, SY order as the kftrack parameters.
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
       
        /// <summary>
        /// Each value has a matching StdDev property further down.
        /// </summary>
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
        /// VarFlag uses the same 0 to 3 latitude error codes as the kftrack parameters.
        /// </summary>
        int VarFlag { get; set;  }
        /// <summary>
        /// DerivativePenalty matters only when VarFlag is 2.
        /// </summary>
        double DerivativePenalty { get; set; }
        /// <summary>
        /// Whether or not BSST is active, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        bool BSSTActive { get; set; }
        /// <summary>
        /// The value of BSST, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        double BSST { get; set; }
        /// <summary>
        /// The standard deviation of BSST, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        double BSSTStdDev { get; set; }
        /// <summary>
        /// Whether or not SSST is active, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        bool SSSTActive { get; set; }
        /// <summary>
        /// The value of SSST, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        double SSST { get; set; }
        /// <summary>
        /// The standard deviation of SSST, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        double SSSTStdDev { get; set; }
        /// <summary>
        /// Whether or not R is active, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        bool RActive { get; set; }
        /// <summary>
        /// The value of R, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        double R { get; set; }
        /// <summary>
        /// The standard deviation of R, see http://arn.ukho.gov.uk/science/sst/ukfsst.shtml
        /// </summary>
        double RStdDev { get; set; }
    }
}
