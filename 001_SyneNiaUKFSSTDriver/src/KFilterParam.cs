/*
 * Holds a track filter's parameters, with an active flag, a value and a standard deviation for
 * each, and fills them from the text files an estimation run leaves behind. ParseParFile first
 * reads a header line holding the parameter count, the negative log likelihood and the maximum
 * gradient component. It then reads each named value from the line after its label. ParseStdFile
 * takes each standard deviation from the end of the first line that names it. Both depend on
 * VarFlag being set beforehand, because it decides whether a0 and b0 are read or set to NaN.
 */
using System;
using System.Xml.Serialization;
using System.Globalization;
using System.IO;
using System.Text;
using log4net;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// Subclasses add engine-specific parameters and write themselves out through SaveToXML;
    /// LoadFromXML is the shared way back, choosing the subclass from the file's text.
    /// </summary>
    [Serializable]
    public abstract class KFilterParam
    {
        /// <summary>
        /// Values for VarFlag; only SOLSTICE makes the PAR and STD parsers read a0 and b0.
        /// </summary>
        public const int UNIFORM = 0;
        public const int SOLSTICE = 1;
        public const int DAILY = 2;
        public const int SPECIFIED = 3;
        /// <summary>
        /// A MaxGradComp at or below this counts as converged, e.g. 0.00005 gives Converges true
        /// and 0.0002 gives false.
        /// </summary>
        protected const double CONVERGENCE_CRITERIA = 0.0001;

        public const int ENGINE_UKFSST = 1;
        public const int ENGINE_KFTRACK = 2;

        public abstract void SaveToXML(string fileName);

        /// <summary>
        /// SetDefaults is virtual, so a subclass override also runs here, before the subclass
        /// constructor body; a UKFSSTParams therefore gets its SST defaults from this call.
        /// </summary>
        protected KFilterParam()
        {
            SetDefaults();
        }

        #region ParameterProperties
        /// <summary>
        /// NumParams, NegLogLike and MaxGradComp come from the PAR header line; Converges is
        /// derived from MaxGradComp.
        /// </summary>
        public int NumParams { get; set; }
        public bool Converges { get; set; }
        public double NegLogLike { get; set; }
        public double MaxGradComp { get; set; }
        public bool FixFirst { get; set; }
        public bool FixLast { get; set; }

        /// <summary>
        /// The active flags are stored and copied only; the parsers here set values whether a flag
        /// is on or off.
        /// </summary>
        public bool UActive { get; set; }
        public bool VActive { get; set; }
        public bool DActive { get; set; }
        public bool BXActive { get; set; }
        public bool BYActive { get; set; }
        public bool SXActive { get; set; }
        public bool SYActive { get; set; }
        public bool A0Active { get; set; }
        public bool B0Active { get; set; }

        public double U { get; set; }
        public double V { get; set; }
        public double D { get; set; }
        public double BX { get; set; }
        public double BY { get; set; }
        public double SX { get; set; }
        public double SY { get; set; }
        public double A0 { get; set; }
        public double B0 { get; set; }

        public double UStdDev { get; set; }
        public double VStdDev { get; set; }
        public double DStdDev { get; set; }
        public double BXStdDev { get; set; }
        public double BYStdDev { get; set; }
        public double SXStdDev { get; set; }
        public double SYStdDev { get; set; }
        public double A0StdDev { get; set; }
        public double B0StdDev { get; set; }

        /// <summary>
        /// Expected to hold UNIFORM, SOLSTICE, DAILY or SPECIFIED; set it before parsing, since it
        /// steers the a0/b0 handling in both parsers.
        /// </summary>
        public int VarFlag { get; set; }
        public double DerivativePenalty { get; set; }
        #endregion

        public virtual void SetDefaults()
        {
            // -1 marks these as not yet read; ParseParFile overwrites them from the header.
            NumParams = -1;
            NegLogLike = -1;
            MaxGradComp = -1;
            Converges = false;

            FixFirst = true;
            FixLast = true;

            UActive = false;
            VActive = false;
            // By default D, BY, SX, SY, A0 and B0 are active while U, V and BX are fixed.
            DActive = true;
            BXActive = false;
            BYActive = true;
            SXActive = true;
            SYActive = true;
            A0Active = true;
            B0Active = true;

            U = 0;
            V = 0;
            D = 200;
            BX = 0;
            BY = 0;
            SX = 0.5;
            SY = 1.5;
            A0 = 0.001;
            B0 = 0;

            UStdDev = 0;
            VStdDev = 0;
            DStdDev = 0;
            BXStdDev = 0;
            BYStdDev = 0;
            SXStdDev = 0;
            SYStdDev = 0;
            A0StdDev = 0;
            B0StdDev = 0;

            // With the SOLSTICE default, a fresh object reads a0 and b0 from PAR and STD files.
            VarFlag = SOLSTICE;
            DerivativePenalty = 0;
        }

        /// <summary>
        /// Writes every base property, one per line, with numbers in current-culture format.
        /// </summary>
        public override string  ToString()
        {
            return ToStringBuilder().ToString();
        }

        /// <summary>
        /// Returned as a builder so a subclass ToString can append its own block after the base
        /// lines, as UKFSSTParams does.
        /// </summary>
        protected StringBuilder ToStringBuilder()
        {
            StringBuilder res = new StringBuilder();

            res.AppendLine("___KFilter Params____");
            res.Append("numParams = ").AppendLine(NumParams.ToString());
            res.Append("negLogLike = ").AppendLine(NegLogLike.ToString());
            res.Append("maxGradComp = ").AppendLine(MaxGradComp.ToString());
            res.Append("converges = ").AppendLine(Converges.ToString());
            res.Append("fixFirst = ").AppendLine(FixFirst.ToString());
            res.Append("fixLast = ").AppendLine(FixLast.ToString());
            res.Append("uActive = ").AppendLine(UActive.ToString());
            res.Append("vActive = ").AppendLine(VActive.ToString());
            res.Append("dActive = ").AppendLine(DActive.ToString());
            res.Append("bXActive = ").AppendLine(BXActive.ToString());
            res.Append("bYActive = ").AppendLine(BYActive.ToString());
            res.Append("sXActive = ").AppendLine(SXActive.ToString());
            res.Append("sYActive = ").AppendLine(SYActive.ToString());
            res.Append("a0Active = ").AppendLine(A0Active.ToString());
            res.Append("b0Active = ").AppendLine(B0Active.ToString());

            res.Append("u = ").AppendLine(U.ToString());
            res.Append("v = ").AppendLine(V.ToString());
            res.Append("d = ").AppendLine(D.ToString());
            res.Append("bX = ").AppendLine(BX.ToString());
            res.Append("bY = ").AppendLine(BY.ToString());
            res.Append("sX = ").AppendLine(SX.ToString());
            res.Append("sY = ").AppendLine(SY.ToString());
            res.Append("a0 = ").AppendLine(A0.ToString());
            res.Append("b0 = ").AppendLine(B0.ToString());

            res.Append("uStdDev = ").AppendLine(UStdDev.ToString());
            res.Append("vStdDev = ").AppendLine(VStdDev.ToString());
            res.Append("dStdDev = ").AppendLine(DStdDev.ToString());
            res.Append("bXStdDev = ").AppendLine(BXStdDev.ToString());
            res.Append("bYStdDev = ").AppendLine(BYStdDev.ToString());
            res.Append("sXStdDev = ").AppendLine(SXStdDev.ToString());
            res.Append("sYStdDev = ").AppendLine(SYStdDev.ToString());
            res.Append("a0StdDev = ").AppendLine(A0StdDev.ToString());
            res.Append("b0StdDev = ").AppendLine(B0StdDev.ToString());

            res.Append("varFlag = ").AppendLine(VarFlag.ToString());
            res.Append("derivativePenalty = ").AppendLine(DerivativePenalty.ToString());

            return res;
        }

        /// <summary>
        /// Copies every base field.
        /// </summary>
        protected KFilterParam(KFilterParam copy)
        {
            // SetDefaults is not called on this path; every value comes from copy, and a null copy
            // throws NullReferenceException here.
            this.NumParams = copy.NumParams;
            this.NegLogLike = copy.NegLogLike;
            this.MaxGradComp = copy.MaxGradComp;
            this.Converges = copy.Converges;

            this.FixFirst = copy.FixFirst;
            this.FixLast = copy.FixLast;

            this.UActive = copy.UActive;
            this.VActive = copy.VActive;
            this.DActive = copy.DActive;
            this.BXActive = copy.BXActive;
            this.BYActive = copy.BYActive;
            this.SXActive = copy.SXActive;
            this.SYActive = copy.SYActive;
            this.A0Active = copy.A0Active;
            this.B0Active = copy.B0Active;

            this.U = copy.U;
            this.V = copy.V;
            this.D = copy.D;
            this.BX = copy.BX;
            this.BY = copy.BY;
            this.SX = copy.SX;
            this.SY = copy.SY;
            this.A0 = copy.A0;
            this.B0 = copy.B0;

            this.UStdDev = copy.UStdDev;
            this.VStdDev = copy.VStdDev;
            this.DStdDev = copy.DStdDev;
            this.BXStdDev = copy.BXStdDev;
            this.BYStdDev = copy.BYStdDev;
            this.SXStdDev = copy.SXStdDev;
            this.SYStdDev = copy.SYStdDev;
            this.A0StdDev = copy.A0StdDev;
            this.B0StdDev = copy.B0StdDev;

            this.VarFlag = copy.VarFlag;
            this.DerivativePenalty = copy.DerivativePenalty;
        }

        /// <summary>
        /// Returns the split lines so an override can read more labels without reopening the file.
        /// A missing file raises FileNotFoundException, and a file with no usable header raises
        /// ApplicationException.
        /// </summary>
        internal virtual string[] ParseParFile(string fileName)
        {
            if (!File.Exists(fileName))
            {
                log.Error("Requested to parse a PAR file that does not exist: " + fileName);
                throw new FileNotFoundException("Parse PAR file requested, but file does not exist: " + fileName);
            }
            bool resultFound = false;
            
            //get the file lines
            string[] lines;
            using (StreamReader reader = new StreamReader(fileName))
            {
                string fileContents = reader.ReadToEnd();
                // Blank lines are dropped, so GetParFileParameter reads a value from the next
                // non-empty line after its label.
                lines = fileContents.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);
                reader.Close();
            }
            

            //pull out stats 
            for (int i = 0; !resultFound && i < lines.Length; i++)
            {
                string currLine = lines[i];
                if (currLine.Contains("="))
                {
                    try
                    {
                        int indexInString = currLine.IndexOf("=", 0);
                        // The value runs from after '=' to the first space found two characters
                        // later, so one space may sit before the number. For "n = 9 f = 12.5 g =
                        // 0.00005", '=' is at 2, the search from 4 finds a space at 5, and
                        // Substring(3, 2) gives " 9", trimmed to 9.
                        string paramStringRead = currLine.Substring(indexInString + 1, currLine.IndexOf(" ", indexInString + 2) - indexInString - 1);
                        NumParams = Int32.Parse(paramStringRead.Trim());

                        //next negative log likelihood
                        indexInString = currLine.IndexOf("=", indexInString + 1);
                        // The second '=' gives NegLogLike in the same way; in the example it is at
                        // 8, and Substring(9, 5) gives " 12.5", parsed with invariant culture.
                        paramStringRead = currLine.Substring(indexInString + 1, currLine.IndexOf(" ", indexInString + 2) - indexInString - 1);
                        NegLogLike = Double.Parse(paramStringRead.Trim(), CultureInfo.InvariantCulture);

                        //next gradient comp
                        indexInString = currLine.IndexOf("=", indexInString + 1);
                        // The third field takes the rest of the line, so it must come last; in the
                        // example it is 0.00005, which sets Converges to true.
                        paramStringRead = currLine.Substring(indexInString + 1);
                        MaxGradComp = Double.Parse(paramStringRead.Trim(), CultureInfo.InvariantCulture);

                        Converges = MaxGradComp <= CONVERGENCE_CRITERIA;

                        resultFound = true;
                    }
                    catch (Exception e)
                    {
                        log.Error("Error occured when trying to find starting line, trying again..", e);
                        resultFound = false;
                    }
                }
            }

            // No line gave all three header fields, so no labelled values are read.
            if (!resultFound)
            {
                log.Error("Error with par file.");
                throw new System.ApplicationException("There was an error in the par file.");
            }

            // PAR labels differ from the property names: uu, vv, vx and vy go to U, V, SX and SY.
            // A missing or unparsable label gives NaN rather than an error.
            U = GetParFileParameter(lines, "uu");
            V = GetParFileParameter(lines, "vv");
            D = GetParFileParameter(lines, "D");

            SX = GetParFileParameter(lines, "vx");
            SY = GetParFileParameter(lines, "vy");
            BX = GetParFileParameter(lines, "bx");
            BY = GetParFileParameter(lines, "by");

            // Only SOLSTICE reads a0 and b0; every other VarFlag value leaves them NaN.
            if (this.VarFlag == SOLSTICE)
            {
                VarFlag = SOLSTICE;

                A0 = GetParFileParameter(lines, "a0");
                B0 = GetParFileParameter(lines, "b0");
            }
            else if (this.VarFlag == UNIFORM)
            {
                VarFlag = UNIFORM;
                A0 = double.NaN;
                B0 = double.NaN;
            }
            else
            {
                A0 = double.NaN;
                B0 = double.NaN;
            }


            return lines;
        }

        /// <summary>
        /// There is no header check here; every value comes from a label search, so an empty or
        /// unrelated file sets NaN in each standard deviation it assigns.
        /// </summary>
        internal virtual string[] ParseStdFile(string fileName)
        {
            if (!File.Exists(fileName))
            {
                log.Error("Requested to parse a STD file that does not exist: " + fileName);
                throw new FileNotFoundException("Parse STD file requested, but file does not exist: " + fileName);
            }

            //get the file lines
            string[] lines;
            using (StreamReader reader = new StreamReader(fileName))
            {
                string fileContents = reader.ReadToEnd();
                lines = fileContents.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);
                reader.Close();
            }

            UStdDev = GetStdFileParameter(lines, "uu");
            VStdDev = GetStdFileParameter(lines, "vv");
            DStdDev = GetStdFileParameter(lines, "D");

            SXStdDev = GetStdFileParameter(lines, "vx");
            SYStdDev = GetStdFileParameter(lines, "vy");
            BXStdDev = GetStdFileParameter(lines, "bx");
            BYStdDev = GetStdFileParameter(lines, "by");

            // DAILY matches neither branch, so A0StdDev and B0StdDev keep their earlier values.
            if (VarFlag == SOLSTICE)
            {
                A0StdDev = GetStdFileParameter(lines, "a0");
                B0StdDev = GetStdFileParameter(lines, "b0");
            }
            else if (VarFlag == UNIFORM || VarFlag == SPECIFIED)
            {
                A0StdDev = double.NaN;
                B0StdDev = double.NaN;
            }

            return lines;
        }
      
        /// <summary>
        /// Matches by plain substring, so the first line containing the name anywhere wins; "D",
        /// for instance, matches any line with a capital D. A line that matches but does not parse
        /// is logged, and the search moves on to later lines.
        /// </summary>
        protected static double GetStdFileParameter(string[] lines, string paramName)
        {
            for (int i = 0; i < lines.Length; i++)
            {
                if (lines[i].Contains(paramName))
                {
                    double stdDev;

                    string paramStringRead = lines[i].Trim();
                    // The value is the text after the last space of the trimmed line, e.g. "  vx
                    // 1.2e-02" gives 0.012. The line must hold a space, because LastIndexOfAny
                    // gives -1 otherwise and Substring(-1) throws ArgumentOutOfRangeException.
                    paramStringRead = paramStringRead.Substring(paramStringRead.LastIndexOfAny(new char[] { ' ' })).Trim();

                    if (double.TryParse(paramStringRead, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out stdDev))
                    {
                        return stdDev;
                    }
                    else
                    {
                        log.Info("Found matching line " + lines[i] + " but could not parse the std. dev.");
                    }
                }
            }
            return double.NaN;
        }
        //lines that follow an element contain the value of the element
        protected static double GetParFileParameter(string[] file, string parameter)
        {
            // The label must be followed by ':' with the number alone on the next line, e.g. "vx:"
            // then "0.5" gives 0.5. A label on the last line makes file[i + 1] run past the array
            // and throw IndexOutOfRangeException.
            for (int i = 0; i < file.Length; i++)
            {
                if (file[i].Contains(parameter + ":"))
                {
                    double result;
                    if (double.TryParse(file[i + 1], NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out result))
                    {
                        return result;
                    }
                    else
                    {
                        log.Info("Found matching line " + file[i] + " but could not parse following line " + file[i + 1]);
                    }
                }
            }
            return double.NaN;
        }
        /// <summary>
        /// The first raw text line containing either root element name decides the type, before any
        /// XML parsing. A missing file throws FileNotFoundException first; a file with neither name
        /// has its whole content logged and throws ApplicationException.
        /// </summary>
        public static KFilterParam LoadFromXML(string fileName)
        {
            XmlSerializer serializer = null;

            if (File.Exists(fileName))
            {
                log.Info("Attempting to find out what kind of object the file represents.");
                using (StreamReader r = new StreamReader(fileName))
                {
                    while (r.Peek() >= 0)
                    {
                        string line = r.ReadLine();
                        log.Debug("Checking line " + line + " for type information.");
                        if (line.Contains("UKFSSTParameters"))
                        {
                            log.Info("File appears to be a UKFSSTParams file.");
                            serializer = new XmlSerializer(typeof(UKFSSTParams));
                            break;
                        }
                        else if (line.Contains("KFTrackParameters"))
                        {
                            log.Info("File appears to be a KFTrackParams file");
                            serializer = new XmlSerializer(typeof(KFTrackParam));
                            break;
                        }
                    }
                }
            }
            else
            {
                throw new System.IO.FileNotFoundException("XML file " + fileName + " does not exist.");
            }

            if (serializer == null)
            {
                StreamReader r = new StreamReader(fileName);
                log.Error("Could not load XML file. " + fileName + r.ReadToEnd());
                r.Close();
                throw new System.ApplicationException("Could not load XML file.");
            }

            log.Info("Trying to deserialize file.");
            using (TextReader reader = new StreamReader(fileName))
            {
                // The result is the concrete type chosen above, cast to the base; XML that does
                // not fit that type makes Deserialize throw InvalidOperationException.
                KFilterParam obj = (KFilterParam)serializer.Deserialize(reader);
                reader.Close();
                return obj;
            }
        }
        /// <summary>
        /// One logger serves every static and instance method of this class.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(KFilterParam));
    }
}
