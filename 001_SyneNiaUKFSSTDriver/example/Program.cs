using System;
using System.IO;
using SyneNia.UKFSSTDriver;

namespace KFilterExample
{
    /// <summary>
    /// Does what a COM client of KFilterCOMClass does (on Windows, an R session): subscribes to every
    /// callback event, calls Test, runs one filter on a track file and has the result exported to KML and CSV.
    /// Usage: KFilterExample.exe track.csv            runs KFTrack
    ///        KFilterExample.exe track.csv SSTSOURCE  runs UKFSST with that SST source (a URL, a GHRSST
    ///                                                type, "from file" or "last SST")
    /// The outputs are track-kftrack.kml/.csv or track-ukfsst.kml/.csv in the current directory.
    /// </summary>
    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("Usage: KFilterExample.exe track.csv [SSTSOURCE]");
                return 2;
            }
            KFilterCOMClass filter = new KFilterCOMClass();
            filter.ReportErrorCB += message => Console.WriteLine("ReportError: " + message);
            filter.ProgressReportCB += (report, step, max) => Console.WriteLine("ProgressReport " + step + "/" + max + ": " + report);
            filter.OperationSuccessCB += () => Console.WriteLine("OperationSuccess");
            filter.ReportCB += report => Console.WriteLine("Report: " + report);
            filter.AddLayerCB += () => Console.WriteLine("AddLayer");
            filter.RemoveLayerCB += () => Console.WriteLine("RemoveLayer");
            filter.ProcessAbortedCB += () => Console.WriteLine("ProcessAborted");
            Console.WriteLine("Test(1) = " + filter.Test(1));

            // A run moves the current directory into the working folder, so the paths are made absolute first.
            string track = Path.GetFullPath(args[0]);
            string output = Path.GetFullPath(Path.GetFileNameWithoutExtension(track) + (args.Length > 1 ? "-ukfsst" : "-kftrack"));
            if (args.Length > 1)
            {
                UKFSSTParams result;
                filter.RunUKFSSTFilter(track, args[1], new UKFSSTParams(), out result, output + ".kml", output + ".csv");
                Console.WriteLine(result);
            }
            else
            {
                KFTrackParam result;
                filter.RunKFTrackFilter(track, new KFTrackParam(), out result, output + ".kml", output + ".csv");
                Console.WriteLine(result);
            }
            Console.WriteLine("Wrote " + output + ".kml and " + output + ".csv");
            return 0;
        }
    }
}
