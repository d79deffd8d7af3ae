/*
 * Splits a line into its tokens, treating tabs, newlines and runs of spaces as one separator.
 */
using System;
using Microsoft.VisualBasic;

namespace TorToTemFix
{
    public class Utils
    {

        public static string[] SplitArgs(string txt)
        {
            txt = Strings.Replace(txt, "\t", " ", 1, -1, CompareMethod.Binary);
            txt = Strings.Replace(txt, "\n", " ", 1, -1, CompareMethod.Binary);
            txt = Strings.LTrim(txt);
            txt = Strings.RTrim(txt);

            // Starts with one slot, so a blank line returns a single null element instead of an
            // empty array.
            string[] result = new string[1];
            int i = 0;

            foreach (string item in txt.Split(' '))
            {
                if (Strings.Trim(item) == item & item != "")
                {
                    if (i > 0)
                    {
                        // Grows by one slot per token after the first.
                        Array.Resize(ref result, i + 1);
                    }

                    result[i] = item;
                    i += 1;
                }
            }
            return result;
        }

    }
}
