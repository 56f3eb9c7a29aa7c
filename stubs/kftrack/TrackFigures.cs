// Part of the stand-ins for kftrack.exe and ukfsst.exe (both build it): the figures they write from the
// input positions, and their par and std files.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace KFilterStandIn
{
    static class TrackFigures
    {
        static readonly CultureInfo ci = CultureInfo.InvariantCulture;

        /// <summary>
        /// The par file (header with n, negative log likelihood and gradient, then each written
        /// parameter at its initial value: no minimisation is run) and the std file (each active
        /// parameter's value over the square root of the number of steps between positions).
        /// </summary>
        public static void WriteParAndStd(string stem, string[] names, IList<int> written, bool[] active, double[] init, double nll, int n)
        {
            using (StreamWriter par = new StreamWriter(stem + ".par"))
            {
                par.Write("# Number of parameters = " + written.Count(i => active[i]) + "  Objective function value = "
                    + nll.ToString("R", ci) + "  Maximum gradient component = 0\n");
                foreach (int i in written)
                    par.Write("# " + names[i] + ":\n" + init[i].ToString("R", ci) + "\n");
            }
            double root = Math.Sqrt(Math.Max(n - 1, 1));
            using (StreamWriter std = new StreamWriter(stem + ".std"))
            {
                std.Write(" index   name   value      std.dev\n");
                int index = 1;
                foreach (int i in written.Where(i => active[i]))
                    std.Write("    " + index++ + "   " + names[i] + "   " + init[i].ToString("R", ci) + "   "
                        + (Math.Abs(init[i]) / root).ToString("R", ci) + "\n");
            }
        }

        /// <summary>
        /// A random walk with drift (u, v nm/day) and diffusion D (nm^2/day), each position seen with
        /// errors sx, sy (degrees): the negative log likelihood of the steps between positions.
        /// </summary>
        public static double NegLogLikelihood(IList<DateTime> dates, IList<double> lon, IList<double> lat,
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

        /// <summary>
        /// A position's variances P11, P12, P21, P22: half the (co)variance of the steps between
        /// positions, in degrees squared.
        /// </summary>
        public static double[] PositionVariances(IList<double> lon, IList<double> lat)
        {
            double[] dLon = Steps(lon), dLat = Steps(lat);
            double p12 = Covariance(dLon, dLat) / 2;
            return new[] { Covariance(dLon, dLon) / 2, p12, p12, Covariance(dLat, dLat) / 2 };
        }

        static double[] Steps(IList<double> x)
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
