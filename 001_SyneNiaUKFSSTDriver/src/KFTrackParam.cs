/*
 * Extends the KFilterParam parameter set with vScale, its active flag and its standard deviation.
 * It is exposed to COM through IKFTrackParam and serialized to XML under the root
 * KFTrackParameters. It is filled from the filter program's .par and .std result files by
 * extending the base parsers. Values come from the copy constructor, SetDefaults or those parsers,
 * and ToString appends them after the base text.
 */
using System;
using System.Xml.Serialization;
using System.IO;
using System.Text;
using log4net;
using System.Runtime.InteropServices;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// Copied from the ukfsst param class
    /// </summary>
    [Serializable]

    [ComSourceInterfaces(typeof(IKFTrackParamEvents))]
    [ClassInterface(ClassInterfaceType.None)]
    [XmlRoot("KFTrackParameters", Namespace = "", IsNullable = false)]
    public class KFTrackParam : KFilterParam, IKFTrackParam
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(KFTrackParam));
        
        /// <summary>
        /// These protected fields reach XML only through the public properties below, because
        /// XmlSerializer writes public members only.
        /// </summary>
        protected bool vScaleActive;
        protected double vScale;
        protected double vScaleStdDev;

        public KFTrackParam(){}

        /// <summary>
        /// The base constructor copies the inherited values first, then the three local fields are
        /// copied.
        /// </summary>
        public KFTrackParam(KFTrackParam copy) : base(copy) {
                vScale = copy.vScale;
                vScaleActive = copy.vScaleActive;
                vScaleStdDev = copy.vScaleStdDev;
        }

        public override void SetDefaults()
        {
            // Base defaults are applied first; vScale then defaults to active, 1.0, with zero
            // deviation.
            base.SetDefaults();
            vScaleActive = true;
            vScale = 1.0;
            vScaleStdDev = 0.0;
        }

        public bool VScaleActive
        {
            get { return vScaleActive; }
            set { vScaleActive = value; }
        }

        public double VScale
        {
            get { return vScale; }
            set { vScale = value; }
        }

        public double VScaleStdDev
        {
            get { return vScaleStdDev; }
            set { vScaleStdDev = value; }
        }

        public override string ToString()
        {
            // Starts from the base class text so that the inherited values appear before this
            // section.
            StringBuilder s = ToStringBuilder();
            s.AppendLine("___KFTrack Params____");
            s.Append("vScaleActive: ").AppendLine(vScaleActive.ToString());
            s.Append("vScale: ").AppendLine(vScale.ToString());
            s.Append("vScaleStdDev: ").AppendLine(vScaleStdDev.ToString());
            return s.ToString();
        }
        /// <summary>
        /// Reads vscale from the header only when VarFlag equals SPECIFIED; otherwise vScale keeps
        /// its current value. The header is returned so that subclasses can read further entries.
        /// </summary>
        internal override string[] ParseParFile(string fileName)
        {
            string[] header = base.ParseParFile(fileName);
            if (VarFlag == SPECIFIED)
            {
                vScale = GetParFileParameter(header, "vscale");    
            }
            return header;
        }

        /// <summary>
        /// Follows the same rule for the standard deviation, taken from the .std header.
        /// </summary>
        internal override string[] ParseStdFile(string fileName)
        {
            string[] header = base.ParseStdFile(fileName);
            if (VarFlag == SPECIFIED)
            {
                vScaleStdDev = GetStdFileParameter(header, "vscale");
            }
            return header;
        }

        /// <summary>
        /// The serializer is built for KFTrackParam. Any failure is logged and rethrown as
        /// ApplicationException, with the original exception kept as the inner exception.
        /// </summary>
        public override void SaveToXML(string fileName)
        {
            try
            {
                XmlSerializer s = new XmlSerializer(typeof(KFTrackParam));
                using TextWriter writer = new StreamWriter(fileName);
                s.Serialize(writer, this);
                writer.Close();
            }
            catch (Exception ex)
            {
                log.Error("Could not save params to file", ex);
                throw new ApplicationException("Could not save to file.", ex);
            }
        }
    }
}
