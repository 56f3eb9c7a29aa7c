// Stands in for kftrack.exe, the Kalman-filter track program that KFTrackRunner.Execute starts in its
// working folder. It reads kftrack.dat (the layout KFTrackDatFileMaker.MakeInput writes) and writes what
// KFTrackRunner.Import reads: kftrack.par, kftrack.std and mpt_<nine digits>.dat. No filter is fitted: the
// parameters stay at their initial values, both tracks are the input positions, and the figures written
// (negative log likelihood, standard deviations, variances) are computed from those positions.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace KFilterStandIn
{
    static class Program
    {
        static readonly CultureInfo ci = CultureInfo.InvariantCulture;
        // The dat file's parameter order (u v D bx by sx sy a0 b0 vscale) under the par file's names.
        static readonly string[] names = { "uu", "vv", "D", "bx", "by", "vx", "vy", "a0", "b0", "vscale" };

        static int Main()
        {
            if (!File.Exists("kftrack.dat"))
            {
                Console.Error.WriteLine("kftrack.dat not found in " + Directory.GetCurrentDirectory());
                return 1;
            }
            // Values are the lines that are neither blank nor comments, in the order MakeInput writes them.
            List<string[]> lines = File.ReadAllLines("kftrack.dat").Select(l => l.Trim())
                .Where(l => l.Length > 0 && !l.StartsWith("#"))
                .Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries)).ToList();
            bool fixFirst = lines[1][0] == "1", fixLast = lines[2][0] == "1";
            bool[] active = lines[3].Select(s => s == "1").ToArray();
            double[] init = lines[4].Select(s => double.Parse(s, ci)).ToArray();
            double[] latErr = lines[5].Select(s => double.Parse(s, ci)).ToArray();
            int varFlag = latErr[0] == 1 ? 1 : latErr[1] == 1 ? 2 : latErr[3] == 1 ? 3 : 0;
            List<DateTime> dates = new List<DateTime>();
            List<double> lon = new List<double>(), lat = new List<double>();
            foreach (string[] p in lines.Skip(6).Where(p => p.Length >= 5))
            {
                dates.Add(new DateTime(int.Parse(p[2]), int.Parse(p[1]), int.Parse(p[0])));
                lon.Add(double.Parse(p[3], ci));
                lat.Add(double.Parse(p[4], ci));
            }
            int n = lon.Count;
            Console.WriteLine("Read " + n + " positions from kftrack.dat (variance flag " + varFlag + ").");

            // Parameters in the par file: the seven track parameters, a0 and b0 for the solstice
            // variance, vscale for the specified one.
            List<int> written = Enumerable.Range(0, 7).ToList();
            if (varFlag == 1) written.AddRange(new[] { 7, 8 });
            if (varFlag == 3) written.Add(9);

            double nll = TrackFigures.NegLogLikelihood(dates, lon, lat, init[0], init[1], init[2], init[5], init[6]);
            Console.WriteLine("Negative log likelihood at the initial values: " + nll.ToString("R", ci));
            TrackFigures.WriteParAndStd("kftrack", names, written, active, init, nll, n);

            // Variances of the positions, zero at a position the dat file marks as known.
            double[] variances = TrackFigures.PositionVariances(lon, lat);
            string mptName = "mpt_" + string.Concat(active.Take(7).Select(a => a ? "1" : "0"))
                + (varFlag == 1 ? "1" : "0") + (varFlag == 2 ? "1" : "0") + ".dat";
            using (StreamWriter mpt = new StreamWriter(mptName))
            {
                mpt.Write("# Most probable track from kftrack.dat, " + n + " positions\n");
                mpt.Write("# Variance flag " + varFlag + ", negative log likelihood " + nll.ToString("R", ci) + "\n");
                mpt.Write("# day date long lat P11 P12 P21 P22 predlong predlat\n");
                for (int i = 0; i < n; i++)
                {
                    bool known = (i == 0 && fixFirst) || (i == n - 1 && fixLast);
                    double[] p = known ? new double[4] : variances;
                    mpt.Write((int)(dates[i] - dates[0]).TotalDays + " " + dates[i].ToString("M/d/yyyy", ci)
                        + " " + lon[i].ToString("R", ci) + " " + lat[i].ToString("R", ci) + " "
                        + string.Join(" ", p.Select(v => v.ToString("R", ci))) + " "
                        + lon[i].ToString("R", ci) + " " + lat[i].ToString("R", ci) + "\n");
                }
            }
            Console.WriteLine("Wrote kftrack.par, kftrack.std and " + mptName + ".");
            return 0;
        }
    }
}
