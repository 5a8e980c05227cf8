using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Helpers
{
    public static class StringCompareExtensions
    {
        /// <summary>
        /// Matches s against pattern s2, where '?' takes one character and '*' skips ahead; the
        /// whole of s must be used.
        /// </summary>
        public static bool IsLike(this string s, string s2)
        {
            bool good = true;
            int p = 0;
            for (int i=0; i<s2.Length;i++)
            {
                // Running past the end of s while pattern characters remain means no match, even
                // if only a '*' is left.
                if (p >= s.Length)
                {
                    good = false;
                    break;
                }

                char ch = s2[i];
                if (ch == '?')
                {
                    p++;
                }
                else
                if (ch == '*')
                {
                    // A trailing '*' takes the rest of s.
                    if (i + 1 >= s2.Length)
                    {
                        p = s.Length;
                        break;
                    }
                    char nch = s2[i + 1];
                    // Searches from p+1, so '*' always takes at least one character: "ab" does not
                    // match "*ab", while "xab" does.
                    int pp = s.IndexOf(nch,p+1);
                    if (pp < 0)
                    {
                        good = false;
                        break;
                    }
                    // The jump lands on the first occurrence of the next pattern character, with
                    // no backtracking to later ones.
                    p = pp;
                }
                else
                if (ch != s[p])
                {
                    good = false;
                    break;
                }
                else
                    p++;
            }
            // Leftover characters in s also fail, e.g. "abc" against "ab".
            return good && (p == s.Length);
        }
    }
}
