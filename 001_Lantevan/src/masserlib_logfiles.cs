/*
 * Appends timestamped lines to a log file in a given folder and rotates the file to a "prev_" copy
 * once it exceeds a size limit set at construction. Write errors are swallowed, so logging never
 * throws to the caller.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantevan
{
    internal class masserlib_logfiles
    {
        private string _LogFileName;

        private int _LogFileMaxSize_Kb;

        public masserlib_logfiles(string LogFileName, int LogFileMaxSize_Kb)
        {
            _LogFileName = LogFileName;
            _LogFileMaxSize_Kb = LogFileMaxSize_Kb;
        }

        private string getTime()
        {
            string stemp = "";
            var timet = DateTime.Now;
            stemp = Strings.Format(timet, "dd.MM.yyyy") + ", ";
            stemp = stemp + Strings.Format(timet.Hour, "00") + ":" + Strings.Format(timet.Minute, "00") + ":" + Strings.Format(timet.Second, "00") + "." + Strings.Format(timet.Millisecond, "000");
            return stemp;
        }

        protected internal void WriteLogFile_V001(string path, string s)
        {
            string preline = "";
            string logpath = path + @"\" + _LogFileName;
            string backlogpath = path + @"\prev_" + _LogFileName;
            // A missing folder means the line is silently dropped.
            if (System.IO.Directory.Exists(path))
            {
                try
                {
                    // FileLen throws when the log does not exist yet, which the catch turns into
                    // an ordinary first write with no rotation note.
                    long log_length = FileSystem.FileLen(logpath);
                    // The limit is in kilobytes, so 100 means more than 102400 bytes triggers
                    // rotation.
                    if (log_length > 1024 * _LogFileMaxSize_Kb)
                    {
                        // Only one previous generation is kept. The old "prev_" file is replaced
                        // by the current log, and the current log is then deleted so the append
                        // below creates a fresh one.
                        System.IO.File.Delete(backlogpath);
                        System.IO.File.Copy(logpath, backlogpath);
                        System.IO.File.Delete(logpath);
                        preline = "Log file deleted, size was " + Conversions.ToString(log_length) + " bytes";
                    }
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    preline = "";
                    ProjectData.ClearProjectError();
                }

                try
                {
                    string s2 = "";
                    var fs1 = new System.IO.FileStream(logpath, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite);
                    var fw = new System.IO.StreamWriter(fs1);
                    if (Operators.CompareString(preline, "", false) != 0)
                    {
                        // The rotation note becomes the first line of the new file, without a
                        // timestamp.
                        fw.WriteLine(preline);
                    }

                    // A "[DEBUG]" tag anywhere in s suppresses the timestamp, and every occurrence
                    // of the tag is removed from the written text.
                    if (s.Contains("[DEBUG]"))
                    {
                        s = s.Replace("[DEBUG]", "");
                        s2 = s;
                    }
                    else
                    {
                        s2 = "[" + getTime() + "] " + s;
                    }

                    fw.WriteLine(s2);
                    fw.Close();
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    preline = "";
                    ProjectData.ClearProjectError();
                }
            }
        }
    }
}
