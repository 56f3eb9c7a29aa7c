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

namespace KFilterStandIn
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
            double nll = TrackFigures.NegLogLikelihood(dates, lon, lat, init[0], init[1], init[2], init[6], init[7]);
            Console.WriteLine("Negative log likelihood at the initial values: " + nll.ToString("R", ci));
            TrackFigures.WriteParAndStd("ukfsst", names, written, active, init, nll, n);

            // Variances of the positions, zero at a position the dat file marks as known.
            double[] variances = TrackFigures.PositionVariances(lon, lat);
            using (StreamWriter mpt = new StreamWriter("mpt.out"))
            using (StreamWriter pred = new StreamWriter("pred.out"))
            {
                for (int i = 0; i < n; i++)
                {
                    bool known = (i == 0 && fixFirst) || (i == n - 1 && fixLast);
                    double[] p = known ? new double[4] : variances;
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
    }
}
