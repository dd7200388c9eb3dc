/*
 * Copies into the caller's list every line of a text file that follows the first line starting
 * with "S9", reporting whether reading succeeded.
 */
using System;
using System.IO;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantevan
{
    internal class lantevanLib_CaliperFilesHandling
    {
        protected internal bool ReadExtraLinesFromHex_V001(string file, List<string> Lines, System.Exception ex = null)
        {
            bool onnistui = true;
            bool merkkiLoytyi = false;
            string temp = "";
            // Lines is emptied first, so after a read error it holds only the lines gathered
            // before the failure.
            Lines.Clear();

            try
            {
                // Read lines into StreamReader, closed also when a read fails
                using StreamReader sr = new StreamReader(file);

                // Read file to Lines list
                do
                {
                    temp = sr.ReadLine();
                    if (temp != null)
                    {
                        // Adding comes before the marker test, so the "S9" line itself is skipped,
                        // but every later line is kept, including further "S9" lines.
                        if (merkkiLoytyi)
                        {
                            Lines.Add(temp);
                        }

                        // The first two characters are compared case-sensitively, and a line
                        // shorter than two characters never matches.
                        if (Operators.CompareString(Strings.Mid(temp, 1, 2), "S9", false) == 0)
                        {
                            merkkiLoytyi = true;
                        }
                    }
                }
                while (temp != null);

                if (merkkiLoytyi)
                {
                    onnistui = true;
                }

                sr.Close();
            }
            catch (System.Exception ex2)
            {
                ProjectData.SetProjectError(ex2);
                onnistui = false;
                if (ex != null)
                {
                    ex = ex2;
                }
                ProjectData.ClearProjectError();
            }

            // The result is also true when no "S9" line was found, because onnistui starts true
            // and only a caught exception sets it false.
            return onnistui;
        }
    }
}
