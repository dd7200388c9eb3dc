/*
 * Folder housekeeping and file-readiness checks on the local file system. The class prunes old
 * subfolders by creation time through a recursive, filter-guarded delete, and copies selected
 * subfolders into a fresh "hcltemp" tree. It also polls a growing file until its size is stable
 * and its tail shows a known end marker, and it tests whether a folder holds matching files.
 * getTime only formats timestamps for the polling trace.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantevan
{
    internal class lantevanLib_DirectoryAndFileHandling
    {

        private void DeleteDirectoryAndAllFiles_V001(string Path, string CheckString)
        {
            // Nothing is deleted unless CheckString is empty or occurs in Path. Subfolder paths
            // extend the parent path, so once the root passes the test the whole subtree does too.
            if (Operators.CompareString(CheckString, "", false) == 0 || Path.Contains(CheckString))
            {
                if (Directory.Exists(Path))
                {
                    // Files are removed first and subfolders recursively next, so the folder is
                    // empty when the final non-recursive Directory.Delete runs.
                    string[] filePaths = Directory.GetFiles(Path);
                    int i;
                    for (i = 0; i <= filePaths.Length - 1; i++)
                        File.Delete(filePaths[i]);
                    string[] directoryPaths = Directory.GetDirectories(Path);
                    for (int j = 0, loopTo1 = directoryPaths.Length - 1; j <= loopTo1; j++)
                    {
                        string subDirectoryPath = directoryPaths[j];
                        DeleteDirectoryAndAllFiles_V001(subDirectoryPath, CheckString);
                    }

                    Directory.Delete(Path);
                }
            }
        }

        protected internal void RemoveExtraFolders_V001(string Path, int MaxFolderCount, string CheckString = "")
        {
            // Pruning starts once the folder count reaches MaxFolderCount, because the test is
            // count > MaxFolderCount − 1.
            if (Directory.GetDirectories(Path).Count() > MaxFolderCount - 1)
            {
                var di = new DirectoryInfo(Path);
                var dirs = di.GetDirectories();
                // Oldest first, so the lowest indexes are the folders to delete.
                Array.Sort(dirs, (d1, d2) => d1.CreationTime.CompareTo(d2.CreationTime));

                int e;
                // The bound Count − 1 − 10 keeps the ten newest folders whatever MaxFolderCount
                // is. With MaxFolderCount 5 and 14 folders, indexes 0–3 are deleted and 10 remain.
                // With 8 folders the loop does not run.
                for (e = 0; e <= dirs.Count() - 1 - 10; e++)
                    DeleteDirectoryAndAllFiles_V001(Path + @"\" + dirs[e].ToString(), CheckString);
            }
        }

        protected internal string CreateBackupFromFolders_V001(string SourceFolder, string DestinationFolder, string[] paths)
        {
            string stemp = "";
            // The backup always goes to DestinationFolder\hcltemp, and any earlier copy there is
            // removed recursively so that the copy starts empty.
            string path = DestinationFolder + @"\" + "hcltemp";
            if (Directory.Exists(path))
            {
                Directory.Delete(path, true);
            }

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
                for (int i = 0, loopTo = paths.Count() - 1; i <= loopTo; i++)
                {
                    // Each entry of paths is appended to both roots as is, so it must begin with a
                    // backslash to form a valid subpath.
                    string newdir = path + paths[i];
                    // A nested path listed first has already created its parent, whose files are
                    // still copied.
                    if (!Directory.Exists(newdir))
                    {
                        Directory.CreateDirectory(newdir);
                    }
                    // Only the top-level files of each listed folder are copied, not its
                    // subfolders. CopyTo does not overwrite, so a folder listed twice makes the
                    // second copy throw.
                    string[] files = Directory.GetFiles(SourceFolder + paths[i], "*.*");
                    foreach (var tiedosto in files)
                    {
                        var info = new FileInfo(tiedosto);
                        info.CopyTo(newdir + @"\" + info.Name);
                    }
                }

                stemp = path;
            }

            return stemp;
        }

        private string getTime()
        {
            string stemp = "";
            var timet = DateTime.Now;
            // The timestamp reads "dd.MM.yyyy, HH:mm:ss.fff", with zero-padded hour, minute,
            // second and milliseconds.
            stemp = Strings.Format(timet, "dd.MM.yyyy") + ", ";
            stemp = stemp + Strings.Format(timet.Hour, "00") + ":" + Strings.Format(timet.Minute, "00") + ":" + Strings.Format(timet.Second, "00") + "." + Strings.Format(timet.Millisecond, "000");
            return stemp;
        }

        protected internal bool WaitForFile_V001(string FileName, [Optional(), DefaultParameterValue("")] ref string str)
        {
            int c = 0;
            int e = 0;
            bool result = false;
            long sz1 = -1L;
            long sz2 = -1L;
            int toiminto1 = 0;
            str = "";
            // Each pass reads the length twice, 500 ms apart. An unstable or zero size, or a tail
            // without an end marker, is counted in e. Any other exception, such as a locked or
            // missing file, is counted in c and waits another 500 ms. str accumulates a trace of
            // every measurement.
            while (true)
            {
                try
                {
                    toiminto1 = 0;
                    var fs1 = new FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 100);
                    sz1 = fs1.Length;
                    str = str + "*** " + getTime() + " koko1=" + Conversions.ToString(sz1);
                    fs1.Close();
                    System.Threading.Thread.Sleep(500);
                    var fs2 = new FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 100);
                    sz2 = fs2.Length;
                    str = str + ", " + getTime() + " koko2=" + Conversions.ToString(sz2);
                    fs2.Close();
                    if (sz1 != sz2 | sz1 == 0L)
                    {
                        toiminto1 = 1;
                        throw new Exception("1-The file is not ready.");
                    }
                    else if (sz1 == sz2 & sz1 != 0L)
                    {
                        using var fs3 = new FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
                        var b = new byte[31];
                        bool haveX = false;
                        // On a file shorter than 30 bytes the negative Position throws, which
                        // counts as an open/read failure (c); the stream is closed all the same.
                        fs3.Position = fs3.Length - 30L;
                        fs3.Read(b, 0, 30);
                        fs3.Close();
                        string stemp = System.Text.Encoding.ASCII.GetString(b);
                        // The last 30 bytes must contain either the closing
                        // HarvestingQualityControl tag or the "~991 " marker for the file to count
                        // as complete.
                        if (stemp.Contains("</HarvestingQualityControl>"))
                        {
                            haveX = true;
                        }
                        else if (stemp.Contains(@"~991 "))
                        {
                            haveX = true;
                        }

                        if (!haveX)
                        {
                            toiminto1 = 1;
                            throw new Exception("2-The file is not ready.");
                        }
                    }

                    result = true;
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    if (toiminto1 == 0) // parsintayritykset
                    {
                        c += 1;
                    }

                    if (toiminto1 == 1) // tiedoston koon eroja
                    {
                        e += 1;
                    }

                    // Giving up comes on the 11th open or read failure or on the 16th not-ready
                    // result, whichever comes first, and returns false.
                    if (c > 10 | e > 15)
                    {
                        str = str + ", Max. tries";
                        result = false;
                        ProjectData.ClearProjectError();
                        break;
                    }

                    if (toiminto1 == 0) // Jos tiedosto on puolivalmis, ei haluta heti aloittaa seuraavaa kertaa, odotetaan vähän
                    {
                        System.Threading.Thread.Sleep(500);
                    }

                    ProjectData.ClearProjectError();
                    continue;
                }

                break;
            }

            // Both retry counts are appended to the trace whether the wait succeeded or failed.
            if (c > 0)
            {
                str = str + ", 1 - returning after " + Conversions.ToString(c) + " tries";
            }

            if (e > 0)
            {
                str = str + ", 2 - returning after " + Conversions.ToString(e) + " tries";
            }

            return result;
        }

        protected internal bool CheckFolder_V001(string polku, string maski, bool M3Check = false)
        {

            // Find all files from protocol folder
            string[] files = Directory.GetFiles(polku, maski);
            // An empty folder returns false before the M3Check filter is looked at.
            if (files.Count() > 0)
            {
                // M3 tarvitsee tarkistuksen että on ainakin 2-32 eli muita filejä kun .120-filet jos yhtikään.
                if (M3Check)
                {
                    bool MoreThan120 = false;
                    foreach (var tiedosto in files)
                    {
                        var info = new FileInfo(tiedosto);
                        // The test is a substring match on the extension. For example, a.120 and
                        // b.120 give false, while adding c.txt gives true.
                        if (!info.Extension.Contains("120"))
                        {
                            MoreThan120 = true;
                            break;
                        }
                    }

                    return MoreThan120;
                }
                else
                {
                    return true;
                }
            }
            else
            {
                return false;
            }
        }
    }
}
