/*
 * Provides a shared base for classes that write an input file for the external filter program,
 * plus static archive helpers built on SharpZipLib. Subclasses implement MakeInput. UnZipFiles,
 * ZipFiles and UnGZipFile move data between archives and plain files, and UnZipFiles uses
 * IsInsideFolder to refuse entries that would resolve outside the target folder. Output paths are
 * built by plain string concatenation, so folder arguments are expected to end with a directory
 * separator, as TEMP_FOLDER does. GetShortPathName exposes the Windows API call of that name for
 * callers that need short paths.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.GZip;
using log4net;

namespace SyneNia.UKFSSTDriver
{
    public abstract class DatFileMaker
    {
        /// <summary>
        /// Scratch folder under the user's temp path. The trailing backslash lets callers append a
        /// file name directly, which the helpers below expect of their folder arguments.
        /// </summary>
        protected static readonly string TEMP_FOLDER = Path.GetTempPath() + "wcukfssttempfolder\\";
        private static readonly ILog log = LogManager.GetLogger(typeof(DatFileMaker));

                
        protected DatFileMaker() {}

        /// <summary>
        /// UKFSSTRunner.Execute calls this between ipr.AddLayer and ipr.RemoveLayer and then checks
        /// ipr.EndedWithSuccess, so a failure reported through ipr stops the run even when nothing
        /// is thrown.
        /// </summary>
        public abstract void MakeInput(Control parentWindow, IProgressReporter ipr, DataTable dt, string outputFile, KFilterParam param, string sstURL, string fileNameSuggestion);

        /// <summary>
        /// Gets the short path name of a given long path.
        /// http://www.codeproject.com/KB/files/UsingFileCommonDialog.aspx
        /// </summary>
        /// <param name="path">The original path.</param>
        /// <param name="shortPath">The resultant short path</param>
        /// <param name="shortPathLength">The length of the short path</param>
        /// <returns>
        /// Zero if failure.
        /// </returns>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
        public static extern int GetShortPathName(
        [MarshalAs(UnmanagedType.LPTStr)]
            string path,
        [MarshalAs(UnmanagedType.LPTStr)]
            StringBuilder shortPath,
        int shortPathLength
        );

        /// <summary>
        /// Unzips files
        /// </summary>
        /// <param name="zipPathAndFile"></param>
        /// <param name="outputFolder"></param>
        /// <param name="deleteZipFile"></param>
        public static IList<string> UnZipFiles(string zipPathAndFile, string outputFolder, bool deleteZipFile)
        {
            // Checked up front so that a missing archive gives a message naming the path.
            if (!File.Exists(zipPathAndFile))
            {
                throw new FileNotFoundException("File " + zipPathAndFile + " does not exist.");
            }

            // Collects the full path of every extracted file and is sorted before it is returned.
            List<string> files = new List<string>();
            using ZipInputStream s = new ZipInputStream(File.OpenRead(zipPathAndFile));
            ZipEntry theEntry;
            // Each call moves s to the next entry, and reading s then yields only that entry's
            // bytes, which the copy loop below relies on.
            while ((theEntry = s.GetNextEntry()) != null)
            {                
                string directoryName = outputFolder;
                // An empty file name marks a directory entry. Such entries are skipped below, and
                // folders are instead created from the file paths.
                string fileName = Path.GetFileName(theEntry.Name);
                // create directory
                if (directoryName != "")
                {
                    Directory.CreateDirectory(directoryName);
                }
                // Entries with .ini anywhere in their name are neither written nor listed.
                if (fileName != String.Empty && theEntry.Name.IndexOf(".ini") < 0)
                {
                    
                    // The entry name is appended as is, so subfolders inside the archive are kept.
                    // For example, C:\tmp\ plus data/a.txt gives C:\tmp\data/a.txt.
                    string filePath = directoryName + theEntry.Name;
                    // Drops a space that directly follows a backslash, so out\ a.txt becomes
                    // out\a.txt.
                    filePath = filePath.Replace("\\ ", "\\");
                    // Rejects entries such as ../x.txt whose resolved path leaves outputFolder.
                    // The stream is closed before throwing, and files already written stay on
                    // disk.
                    if (!IsInsideFolder(directoryName, filePath))
                    {
                        s.Close();
                        throw new InvalidDataException("Zip entry " + theEntry.Name + " lies outside folder " + outputFolder + ".");
                    }
                    //keep track of the file
                    files.Add(filePath);

                    // Creates any nested folders named in the entry path, which the earlier
                    // CreateDirectory on outputFolder does not cover.
                    string directoryPath = Path.GetDirectoryName(filePath);
                    if (!Directory.Exists(directoryPath))
                    {
                        Directory.CreateDirectory(directoryPath);
                    }


                    // File.Create overwrites an existing file with the same name.
                    using (FileStream streamWriter = File.Create(filePath))
                    {
                        byte[] data = new byte[2048];
                        while (true)
                        {
                            // Read returns 0 at the end of the current entry, not of the whole
                            // archive, and that ends this copy loop.
                            int size = s.Read(data, 0, data.Length);
                            if (size > 0)
                            {
                                streamWriter.Write(data, 0, size);
                            }
                            else
                            {
                                break;
                            }
                        }
                        streamWriter.Flush();
                        streamWriter.Close();
                    }
                }
            }
            s.Close();
            // The archive is deleted only after every entry has been extracted; any exception
            // above leaves it in place.
            if ( deleteZipFile ) File.Delete(zipPathAndFile);
            files.Sort();
            return files;
        }

        /// <summary>
        /// Resolves both paths to absolute form and tests by case-insensitive prefix. An empty
        /// folder means the current directory, and a separator is appended to it so that a sibling
        /// such as C:\work2 does not match C:\work. A non-empty folder is compared as given.
        /// </summary>
        private static bool IsInsideFolder(string folder, string path)
        {
            string basePath = Path.GetFullPath(folder.Length == 0 ? "." : folder);
            if (folder.Length == 0 && !basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                basePath += Path.DirectorySeparatorChar;
            }
            return Path.GetFullPath(path).StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Zips a list of files
        /// </summary>
        /// <param name="files"></param>
        /// <param name="outputFile"></param>
        public static void ZipFiles(IList<string> files, string outputFile)
        {
            string zipFileName = outputFile;
            // Only a path with no extension at all gets .zip; report.dat stays report.dat.
            if (Path.GetExtension(zipFileName).Length == 0)
            {
                zipFileName = Path.ChangeExtension(zipFileName, ".zip");
            }

            try
            {
                using ZipOutputStream s = new ZipOutputStream(File.Create((zipFileName)));
                foreach (string file in files)
                {
                    //get the file
                    ZipEntry entry = new ZipEntry(Path.GetFileName(file));
                    s.PutNextEntry(entry);
                    // A path ending in / is added as an entry with no data.
                    if (!file.EndsWith("/"))
                    {
                        using FileStream fs = File.OpenRead(file);
                        // The whole file is read in one call into a buffer the size of the file.
                        byte[] buffer = new byte[fs.Length];
                        fs.Read(buffer, 0, buffer.Length);
                        s.Write(buffer, 0, buffer.Length);
                    }
                }
                // Finish writes the archive's closing directory; without it the zip cannot be
                // read.
                s.Finish();
                s.Close();
            }
            catch (Exception ex)
            {
                // Logged here and rethrown unchanged, so callers still see the original exception.
                log.Error("Problem adding to zip archive", ex);
                throw;
            }
        }

        /// <summary>
        /// Unzips a gzip compressed file, returns the path to the uncompressed file.
        /// </summary>
        /// <param name="gzipPathAndFile"></param>
        /// <param name="outputFolder"></param>
        /// <param name="deleteZipFile"></param>
        /// <returns></returns>
        public static string UnGZipFile(string gzipPathAndFile, string outputFolder, bool deleteZipFile)
        {
            using GZipInputStream s = new GZipInputStream(File.OpenRead(gzipPathAndFile));

            string directoryName = outputFolder;
            // Always drops the last three characters of the path. C:\in\a.nc.gz gives a.nc, which
            // is written to outputFolder + a.nc.
            string fileName = Path.GetFileName(gzipPathAndFile.Substring(0, gzipPathAndFile.Length-3));
            string resultFile = directoryName + fileName;
            // create directory
            if (directoryName != "")
            {
                Directory.CreateDirectory(directoryName);
            }

            // Only an empty name, such as from a source path C:\.gz, skips writing; the returned
            // path is still built.
            if (fileName != String.Empty)
            {
                resultFile = resultFile.Replace("\\ ", "\\");
                string directoryPath = Path.GetDirectoryName(resultFile);
                if (!Directory.Exists(directoryPath))
                {
                    Directory.CreateDirectory(directoryPath);
                }


                using (FileStream streamWriter = File.Create(resultFile))
                {
                    byte[] data = new byte[2048];
                    while (true)
                    {
                        // Read returns 0 once the decompressed stream is exhausted.
                        int size = s.Read(data, 0, data.Length);
                        if (size > 0)
                        {
                            streamWriter.Write(data, 0, size);
                        }
                        else
                        {
                            break;
                        }
                    }
                    streamWriter.Flush();
                    streamWriter.Close();
                }
            }

            s.Close();

            // The source is removed only after the copy has finished without an exception.
            if (deleteZipFile) File.Delete(gzipPathAndFile);
            return resultFile;
        }
    }
}
