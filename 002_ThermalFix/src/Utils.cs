using System;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ThermalFix
{
    [StandardModule]
    sealed class Utils
    {
        /// <summary>
        /// Splits on spaces after turning tabs and newlines into spaces, dropping empty tokens. A
        /// blank line yields a one-element array holding null, not an empty array.
        /// </summary>
        public static string[] SplitArg(string txt)
        {
            txt = Strings.Replace(txt, "\t", " ");
            txt = Strings.Replace(txt, "\n", " ");
            txt = Strings.LTrim(txt);
            txt = Strings.RTrim(txt);
            var arr = new string[1];
            int num = 0;
            string[] txtArr = txt.Split(' ');
            for (int i = 0; i < txtArr.Length; i++)
            {
                string no = txtArr[i];
                // Because splitting happens only on spaces, any remaining token other than "" has
                // no surrounding whitespace to trim.
                if (Operators.CompareString(Strings.Trim(no), no, false) == 0 & Operators.CompareString(no, "", false) != 0)
                {
                    if (num > 0)
                    {
                        // Grows the array one slot per token and keeps earlier entries.
                        arr = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(arr, new string[num + 1]);
                    }
                    arr[num] = no;
                    num = checked(num + 1);
                }
            }
            return arr;
        }
    }
}
