/*
 * Splits a line into whitespace-separated tokens, treating tabs and newlines as spaces and
 * dropping empty pieces; Module1 reads keywords and values by token position, e.g. "\tNNODE  12"
 * gives "NNODE" and "12".
 */
using System;

using Microsoft.VisualBasic;

namespace ThermalFix
{
    static class Utils
    {
        public static string[] SplitArg(string txt)
        {
            txt = Strings.Replace(txt, "\t", " ");
            txt = Strings.Replace(txt, "\n", " ");
            txt = Strings.LTrim(txt);
            txt = Strings.RTrim(txt);
            // A blank line returns a one-element array holding null, since the slot is never
            // filled.
            var arr = new string[1];
            int num = 0;
            foreach (string token in txt.Split(' '))
            {
                if (Strings.Trim(token) == token & token != "")
                {
                    if (num > 0)
                    {
                        Array.Resize(ref arr, num + 1);
                    }
                    arr[num] = token;
                    num++;
                }
            }
            return arr;
        }
    }
}
