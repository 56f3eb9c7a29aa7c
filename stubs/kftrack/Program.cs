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

namespace KFTrackStandIn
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
            int nActive = written.Count(i => active[i]);

            double nll = NegLogLikelihood(dates, lon, lat, init[0], init[1], init[2], init[5], init[6]);
            Console.WriteLine("Negative log likelihood at the initial values: " + nll.ToString("R", ci));

            // No minimisation is run, so the parameters are reported as they stand with no gradient left.
            using (StreamWriter par = new StreamWriter("kftrack.par"))
            {
                par.Write("# Number of parameters = " + nActive + "  Objective function value = "
                    + nll.ToString("R", ci) + "  Maximum gradient component = 0\n");
                foreach (int i in written)
                    par.Write("# " + names[i] + ":\n" + init[i].ToString("R", ci) + "\n");
            }
            // Standard deviations of the active parameters: each value over the square root of the
            // number of steps between positions.
            double root = Math.Sqrt(Math.Max(n - 1, 1));
            using (StreamWriter std = new StreamWriter("kftrack.std"))
            {
                std.Write(" index   name   value      std.dev\n");
                int index = 1;
                foreach (int i in written.Where(i => active[i]))
                    std.Write("    " + index++ + "   " + names[i] + "   " + init[i].ToString("R", ci) + "   "
                        + (Math.Abs(init[i]) / root).ToString("R", ci) + "\n");
            }

            // Variances of the positions: half the (co)variance of the steps between positions, in
            // degrees squared, and zero at a position the dat file marks as known.
            double[] dLon = Steps(lon), dLat = Steps(lat);
            double p11 = Covariance(dLon, dLon) / 2, p12 = Covariance(dLon, dLat) / 2, p22 = Covariance(dLat, dLat) / 2;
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
                    double[] p = known ? new double[4] : new[] { p11, p12, p12, p22 };
                    mpt.Write((int)(dates[i] - dates[0]).TotalDays + " " + dates[i].ToString("M/d/yyyy", ci)
                        + " " + lon[i].ToString("R", ci) + " " + lat[i].ToString("R", ci) + " "
                        + string.Join(" ", p.Select(v => v.ToString("R", ci))) + " "
                        + lon[i].ToString("R", ci) + " " + lat[i].ToString("R", ci) + "\n");
                }
            }
            Console.WriteLine("Wrote kftrack.par, kftrack.std and " + mptName + ".");
            return 0;
        }

        /// <summary>
        /// A random walk with drift (u, v nm/day) and diffusion D (nm^2/day), each position seen with
        /// errors sx, sy (degrees): the negative log likelihood of the steps between positions.
        /// </summary>
        static double NegLogLikelihood(List<DateTime> dates, List<double> lon, List<double> lat,
            double u, double v, double d, double sx, double sy)
        {
            double nll = 0;
            for (int i = 1; i < lon.Count; i++)
            {
                double dt = (dates[i] - dates[i - 1]).TotalDays;
                double cos = Math.Cos((lat[i] + lat[i - 1]) * Math.PI / 360);
                double rx = (lon[i] - lon[i - 1]) * 60 * cos - u * dt, ry = (lat[i] - lat[i - 1]) * 60 - v * dt;
                double vx = 2 * d * dt + 2 * Math.Pow(60 * sx * cos, 2), vy = 2 * d * dt + 2 * Math.Pow(60 * sy, 2);
                if (vx > 0 && vy > 0)
                    nll += 0.5 * (Math.Log(2 * Math.PI * vx) + rx * rx / vx + Math.Log(2 * Math.PI * vy) + ry * ry / vy);
            }
            return nll;
        }

        static double[] Steps(List<double> x)
        {
            return Enumerable.Range(1, Math.Max(x.Count - 1, 0)).Select(i => x[i] - x[i - 1]).ToArray();
        }

        static double Covariance(double[] a, double[] b)
        {
            if (a.Length < 2) return 0;
            double ma = a.Average(), mb = b.Average();
            return Enumerable.Range(0, a.Length).Sum(i => (a[i] - ma) * (b[i] - mb)) / (a.Length - 1);
        }
    }
}
