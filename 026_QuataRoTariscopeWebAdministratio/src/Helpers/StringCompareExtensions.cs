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
                // Running past the end of s while pattern characters other than a '*' remain
                // means no match.
                if (p >= s.Length && s2[i] != '*')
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
                    // Tries every position from p on, so '*' may also take no characters: "ab"
                    // matches "*ab", as does "xab".
                    for (int k = p; k < s.Length; k++)
                    {
                        if (s.Substring(k).IsLike(s2.Substring(i + 1)))
                            return true;
                    }
                    int pp = s.IndexOf(nch,p);
                    if (pp < 0)
                    {
                        good = false;
                        break;
                    }
                    // Every later position was already tried above, so going on from here ends
                    // without a match.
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
