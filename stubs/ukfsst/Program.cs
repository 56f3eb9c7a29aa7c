// Stands in for ukfsst.exe, the Kalman-filter track program with sea surface temperature that
// UKFSSTRunner.Execute starts in its working folder. It reads UKFSST.dat (the layout
// UKFSSTDatFileMaker.MakeInput writes) and writes what UKFSSTRunner.Import reads: ukfsst.par, ukfsst.std,
// mpt.out and pred.out. No filter is fitted: the parameters stay at their initial values, both tracks are
// the input positions with the observed SST (where a position has none, the nearest cell of the SST grid
// nearest in date), and the figures written (negative log likelihood, standard deviations, variances) are
// computed from those positions.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace UKFSSTStandIn
{
    static class Program
    {
        static readonly CultureInfo ci = CultureInfo.InvariantCulture;
        // The dat file's parameter order (u v D bx by bsst sx sy ssst a0 b0 r) under the par file's names.
        static readonly string[] names = { "uu", "vv", "D", "bx", "by", "bsst", "vx", "vy", "vsst", "a0", "b0", "radius" };

        static int Main()
        {
            string datFile = Directory.GetFiles(".").FirstOrDefault(f => Path.GetFileName(f).ToLower() == "ukfsst.dat");
            if (datFile == null)
            {
                Console.Error.WriteLine("ukfsst.dat not found in " + Directory.GetCurrentDirectory());
                return 1;
            }
            // Values are the lines that are neither blank nor comments, in the order MakeInput writes them.
            List<string[]> lines = File.ReadAllLines(datFile).Select(l => l.Trim())
                .Where(l => l.Length > 0 && !l.StartsWith("#"))
                .Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries)).ToList();
            int n = int.Parse(lines[0][0]);
            bool fixFirst = lines[1][0] == "1", fixLast = lines[2][0] == "1";
            bool[] active = lines[3].Select(s => s == "1").ToArray();
            double[] init = lines[4].Select(s => double.Parse(s, ci)).ToArray();
            int varFlag = int.Parse(lines[5][0]);
            DateTime[] dates = lines.Skip(6).Take(n).Select(p => new DateTime(int.Parse(p[0]), int.Parse(p[1]), int.Parse(p[2]))).ToArray();
            // Observations: value, kind (1 longitude, 2 latitude, 3 SST), fixed flag, position number from 1.
            double[][] obs = new double[3][];
            for (int k = 0; k < 3; k++)
                obs[k] = Enumerable.Repeat(double.NaN, n).ToArray();
            int at = 6 + n, nobs = int.Parse(lines[at][0]);
            foreach (string[] o in lines.Skip(at + 1).Take(nobs))
                obs[int.Parse(o[1]) - 1][int.Parse(o[3]) - 1] = double.Parse(o[0], ci);
            at += 1 + nobs;
            int nFiles = int.Parse(lines[at][0]);
            string[] files = lines.Skip(at + 1).Take(nFiles).Select(p => string.Join(" ", p).Replace('\\', '/')).ToArray();
            DateTime[] fileDates = lines.Skip(at + 1 + nFiles).Take(nFiles)
                .Select(p => new DateTime(int.Parse(p[0]), int.Parse(p[1]), int.Parse(p[2]))).ToArray();
            Console.WriteLine("Read " + n + " positions, " + nobs + " observations and " + nFiles + " SST files from " + Path.GetFileName(datFile) + ".");

            double[] lon = Filled(obs[0]), lat = Filled(obs[1]), sst = new double[n];
            Dictionary<int, List<double[]>> grids = new Dictionary<int, List<double[]>>();
            for (int i = 0; i < n; i++)
            {
                sst[i] = obs[2][i];
                if (double.IsNaN(sst[i]) && nFiles > 0)
                {
                    int f = Enumerable.Range(0, nFiles).OrderBy(j => Math.Abs((fileDates[j] - dates[i]).TotalDays)).First();
                    if (!grids.ContainsKey(f))
                        grids[f] = ReadGrid(files[f]);
                    sst[i] = Nearest(grids[f], lat[i], lon[i]);
                }
            }

            List<int> written = Enumerable.Range(0, 9).Concat(varFlag == 1 ? new[] { 9, 10 } : new int[0]).Concat(new[] { 11 }).ToList();
            int nActive = written.Count(i => active[i]);
            double nll = NegLogLikelihood(dates, lon, lat, init[0], init[1], init[2], init[6], init[7]);
            Console.WriteLine("Negative log likelihood at the initial values: " + nll.ToString("R", ci));

            // No minimisation is run, so the parameters are reported as they stand with no gradient left.
            using (StreamWriter par = new StreamWriter("ukfsst.par"))
            {
                par.Write("# Number of parameters = " + nActive + "  Objective function value = "
                    + nll.ToString("R", ci) + "  Maximum gradient component = 0\n");
                foreach (int i in written)
                    par.Write("# " + names[i] + ":\n" + init[i].ToString("R", ci) + "\n");
            }
            // Standard deviations of the active parameters: each value over the square root of the
            // number of steps between positions.
            double root = Math.Sqrt(Math.Max(n - 1, 1));
            using (StreamWriter std = new StreamWriter("ukfsst.std"))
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
            using (StreamWriter mpt = new StreamWriter("mpt.out"))
            using (StreamWriter pred = new StreamWriter("pred.out"))
            {
                for (int i = 0; i < n; i++)
                {
                    bool known = (i == 0 && fixFirst) || (i == n - 1 && fixLast);
                    double[] p = known ? new double[4] : new[] { p11, p12, p12, p22 };
                    string position = lon[i].ToString("R", ci) + " " + lat[i].ToString("R", ci) + " " + sst[i].ToString("R", ci);
                    mpt.Write(position + " " + string.Join(" ", p.Select(v => v.ToString("R", ci))) + "\n");
                    pred.Write(position + "\n");
                }
            }
            Console.WriteLine("Wrote ukfsst.par, ukfsst.std, mpt.out and pred.out.");
            return 0;
        }

        /// <summary>A position's missing value taken from the nearest position that has one.</summary>
        static double[] Filled(double[] x)
        {
            int[] known = Enumerable.Range(0, x.Length).Where(i => !double.IsNaN(x[i])).ToArray();
            return Enumerable.Range(0, x.Length)
                .Select(i => known.Length == 0 ? double.NaN : x[known.OrderBy(k => Math.Abs(k - i)).First()]).ToArray();
        }

        /// <summary>An SST grid file: lines of latitude, longitude (0 to 360) and SST.</summary>
        static List<double[]> ReadGrid(string file)
        {
            return File.ReadAllLines(file).Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))
                .Where(p => p.Length >= 3).Select(p => p.Take(3).Select(s => double.Parse(s, ci)).ToArray()).ToList();
        }

        static double Nearest(List<double[]> grid, double lat, double lon)
        {
            if (grid.Count == 0) return double.NaN;
            return grid.OrderBy(c => Math.Pow(c[0] - lat, 2) + Math.Pow((Math.Abs(c[1] - lon) + 180) % 360 - 180, 2)).First()[2];
        }

        /// <summary>
        /// A random walk with drift (u, v nm/day) and diffusion D (nm^2/day), each position seen with
        /// errors sx, sy (degrees): the negative log likelihood of the steps between positions.
        /// </summary>
        static double NegLogLikelihood(DateTime[] dates, double[] lon, double[] lat,
            double u, double v, double d, double sx, double sy)
        {
            double nll = 0;
            for (int i = 1; i < lon.Length; i++)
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

        static double[] Steps(double[] x)
        {
            return Enumerable.Range(1, Math.Max(x.Length - 1, 0)).Select(i => x[i] - x[i - 1]).ToArray();
        }

        static double Covariance(double[] a, double[] b)
        {
            if (a.Length < 2) return 0;
            double ma = a.Average(), mb = b.Average();
            return Enumerable.Range(0, a.Length).Sum(i => (a[i] - ma) * (b[i] - mb)) / (a.Length - 1);
        }
    }
}
