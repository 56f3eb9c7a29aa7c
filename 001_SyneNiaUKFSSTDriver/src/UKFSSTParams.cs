/*
 * Extends the base filter parameters with three more estimated quantities, bSST, sSST and r, each
 * carried as an active flag, a value and a standard deviation. It hooks into the base flow by
 * overriding SetDefaults, ToString, ParseParFile and ParseStdFile; each override calls the base
 * version first and then handles its own labels. Its XML root name, UKFSSTParameters, is the
 * marker KFilterParam.LoadFromXML looks for to pick this type, and SaveToXML writes that same
 * root.
 */
using System;
using System.Xml.Serialization;
using log4net;
using System.Runtime.InteropServices;

namespace SyneNia.UKFSSTDriver
{
    [Serializable]
    [ComSourceInterfaces(typeof(IUKFSSTParamsEvents))]
    [ClassInterface(ClassInterfaceType.None)]
    [XmlRoot("UKFSSTParameters", Namespace = "", IsNullable = false)]
    public class UKFSSTParams : KFilterParam, IUKFSSTParams
    {
        /// <summary>
        /// Backing fields for the properties below; XmlSerializer writes public read/write
        /// properties, not protected fields, so the properties are what ends up in the XML.
        /// </summary>
        protected bool bSSTActive;
        protected double bSST;
        protected double bSSTStdDev;
        protected bool sSSTActive;
        protected double sSST;
        protected double sSSTStdDev;
        protected bool rActive;
        protected double r;
        protected double rStdDev;

        /// <summary>
        /// XmlSerializer needs this parameterless constructor; defaults come from the base
        /// constructor's SetDefaults call, and deserialization then overwrites the values present
        /// in the file.
        /// </summary>
        public UKFSSTParams()
        {
        }

        /// <summary>
        /// The base copy constructor copies the shared fields, then the nine SST fields are copied
        /// here.
        /// </summary>
        public UKFSSTParams(UKFSSTParams copy)
            : base(copy)
        {
            bSSTActive = copy.bSSTActive;
            bSST = copy.bSST;
            bSSTStdDev = copy.bSSTStdDev;

            sSSTActive = copy.sSSTActive;
            sSST = copy.sSST;
            sSSTStdDev = copy.sSSTStdDev;

            rActive = copy.rActive;
            r = copy.r;
            rStdDev = copy.rStdDev;
        }

        /// <summary>
        /// After the base defaults, bSST and sSST start active and r starts fixed at 200.
        /// </summary>
        public override void SetDefaults()
        {
            base.SetDefaults();            
            bSSTActive = true;
            bSST = 0;
            bSSTStdDev = 0;

            sSSTActive = true;
            sSST = 0.1;
            sSSTStdDev = 0;

            rActive = false;
            r = 200;
            rStdDev = 0;
        }

        /// <summary>
        /// Appends after the base lines, using "name: value" instead of the base "name = value"
        /// form.
        /// </summary>
        public override string ToString()
        {
            System.Text.StringBuilder res = base.ToStringBuilder();

            res.AppendLine("___UKFSST Params____");
            res.Append("bSSTActive: ").AppendLine(bSSTActive.ToString());
            res.Append("bSST: ").AppendLine(bSST.ToString());
            res.Append("bSSTStdDev: ").AppendLine(bSSTStdDev.ToString());
            
            res.Append("sSSTActive: ").AppendLine(sSSTActive.ToString());
            res.Append("sSST: ").AppendLine(sSST.ToString());
            res.Append("sSSTStdDev: ").AppendLine(sSSTStdDev.ToString());
            
            res.Append("rActive: ").AppendLine(rActive.ToString());
            res.Append("r: ").AppendLine(r.ToString());
            res.Append("rStdDev: ").AppendLine(rStdDev.ToString());

            return res.ToString();
        }

        private static readonly ILog log = LogManager.GetLogger(typeof(UKFSSTParams));

        /// <summary>
        /// The base call throws on a missing file or a bad header, so these labels are read only
        /// from a file that passed. The labels vsst, bsst and radius go to SSST, BSST and R, with
        /// NaN when a label is absent.
        /// </summary>
        internal override string[] ParseParFile(string fileName)
        {
            string[] lines = base.ParseParFile(fileName);

            sSST = GetParFileParameter(lines, "vsst");
            bSST = GetParFileParameter(lines, "bsst");
            r = GetParFileParameter(lines, "radius");
            

            return lines;
        }

        internal override string[] ParseStdFile(string fileName)
        {
            // The base call sets the shared standard deviations; its returned lines are discarded,
            // and the file is read a second time below.
            base.ParseStdFile(fileName);

            //get the file lines
            string[] lines;
            using (System.IO.StreamReader reader = new System.IO.StreamReader(fileName))
            {
                string fileContents = reader.ReadToEnd();
                lines = fileContents.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);
                reader.Close();
            }

            sSSTStdDev = GetStdFileParameter(lines, "vsst");
            // bx, by, a0 and b0 are looked up by the same rule as in the base, so they get the
            // same values from the same file.
            BXStdDev = GetStdFileParameter(lines, "bx");
            BYStdDev = GetStdFileParameter(lines, "by");
            bSSTStdDev = GetStdFileParameter(lines, "bsst");
            rStdDev = GetStdFileParameter(lines, "radius");

            if (VarFlag == SOLSTICE)
            {
                A0StdDev = GetStdFileParameter(lines, "a0");
                B0StdDev = GetStdFileParameter(lines, "b0");
            }
            else if (VarFlag == UNIFORM)
            {
                A0StdDev = double.NaN;
                B0StdDev = double.NaN;
            }

            return lines;
        }
        
        /// <summary>
        /// Any serialization or IO failure is logged and rethrown as ApplicationException; the
        /// writer is closed either way.
        /// </summary>
        public override void SaveToXML(string fileName)
        {
            try
            {
                // Built for the concrete type, so the root element is UKFSSTParameters, which
                // LoadFromXML recognises.
                XmlSerializer serializer = new XmlSerializer(typeof(UKFSSTParams));
                using System.IO.TextWriter writer = new System.IO.StreamWriter(fileName);
                serializer.Serialize(writer, this);
                writer.Close();
            }
            catch (Exception e)
            {
                log.Error("Could not save params to file", e);
                throw new System.ApplicationException("Could not save to file.", e);
            }
            
        }


        #region PropertiesForCOM

        /// <summary>
        /// Public wrappers through which COM clients and XmlSerializer reach the protected fields;
        /// setters store any value without checks.
        /// </summary>
        public bool BSSTActive
        {
            get
            {
                return bSSTActive;
            }
            set
            {
                bSSTActive = value;
            }
        }
        public double BSST
        {
            get
            {
                return bSST;
            }
            set
            {
                bSST = value;
            }
        }
        public double BSSTStdDev
        {
            get
            {
                return bSSTStdDev;
            }
            set
            {
                bSSTStdDev = value;
            }
        }

        public bool SSSTActive
        {
            get
            {
                return sSSTActive;
            }
            set
            {
                sSSTActive = value;
            }
        }

        public double SSST
        {
            get
            {
                return sSST;
            }
            set
            {
                sSST = value;
            }
        }

        public double SSSTStdDev
        {
            get
            {
                return sSSTStdDev;
            }
            set
            {
                sSSTStdDev = value;
            }
        }

        public bool RActive
        {
            get
            {
                return rActive;
            }
            set
            {
                rActive = value;
            }
        }
        public double R
        {
            get
            {
                return r;
            }
            set
            {
                r = value;
            }
        }

        public double RStdDev
        {
            get
            {
                return rStdDev;
            }
            set
            {
                rStdDev = value;
            }
        }
        #endregion
    }
}
