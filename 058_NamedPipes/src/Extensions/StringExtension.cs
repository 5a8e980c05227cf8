using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;

namespace QuataRo.Shared.Extensions
{
  /// <summary>
  /// String helpers shared by the parts outside the parser and DAL assemblies, with the same rules
  /// as their StringExtension and DatabaseModelExtensions modules.
  /// </summary>
  public static class StringExtension
  {
    public static bool IsNullOrEmpty(this string a) => string.IsNullOrEmpty(a);

    public static bool IsNotEmpty(this string a) => !string.IsNullOrEmpty(a);

    public static bool IsNotNull(this object a) => a != null;

    /// <summary>A null string counts as whitespace, as does the empty string.</summary>
    public static bool IsNullOrWhitespace(this string a)
    {
      if (a != null)
      {
        for (int i = 0; i < a.Length; i++)
        {
          if (!char.IsWhiteSpace(a[i]))
            return false;
        }
      }
      return true;
    }

    /// <summary>
    /// VB Like syntax: ? is one char, * is any run, # is one digit, [set] and [!set]. The whole
    /// input must match. Null input or an empty pattern gives false.
    /// </summary>
    public static bool IsLike(this string input, string wildcardPattern)
    {
      if (input == null || string.IsNullOrEmpty(wildcardPattern))
        return false;
      string regexPattern = "^" + Regex.Escape(wildcardPattern) + "$";
      regexPattern = regexPattern.Replace(@"\[!", "[^")
                                 .Replace(@"\[", "[")
                                 .Replace(@"\]", "]")
                                 .Replace(@"\?", ".")
                                 .Replace(@"\*", ".*")
                                 .Replace(@"\#", @"\d");
      try
      {
        return Regex.IsMatch(input, regexPattern);
      }
      catch (ArgumentException ex)
      {
        throw new ArgumentException($"Invalid pattern: {wildcardPattern}", ex);
      }
    }

    /// <summary>
    /// The text before the first untiltext; the whole value when untiltext is absent or at the
    /// start ("123#45" gives "123", "#45" stays "#45").
    /// </summary>
    public static string SubstringUntil(this string value, string untiltext)
    {
      if (string.IsNullOrEmpty(value))
        return value;
      int index = value.IndexOf(untiltext, StringComparison.Ordinal);
      return index > 0 ? value.Substring(0, index) : value;
    }

    /// <summary>The text after the first fromtext; the whole value when fromtext is absent.</summary>
    public static string SubstringFrom(this string value, string fromtext)
    {
      if (string.IsNullOrEmpty(value))
        return value;
      int index = value.IndexOf(fromtext, StringComparison.Ordinal);
      return index >= 0 ? value.Substring(index + fromtext.Length) : value;
    }

    /// <summary>Digits only: "-1", "1.5" and " 7" are not numeric. Null is not numeric.</summary>
    public static bool IsNumeric(this string value)
    {
      return value != null && float.TryParse(value, NumberStyles.None, CultureInfo.CurrentCulture, out _);
    }

    /// <summary>A date in the current culture. Null is not a date.</summary>
    public static bool IsDate(this string value)
    {
      return value != null && DateTime.TryParse(value, null, DateTimeStyles.None, out _);
    }

    /// <summary>Every exception from a is swallowed.</summary>
    public static void TryAction(this Action a)
    {
      try
      {
        a();
      }
      catch
      {
      }
    }

    /// <summary>An exception gives the type default.</summary>
    public static TInput TryAction<TInput>(this Func<TInput> a)
    {
      try
      {
        return a();
      }
      catch
      {
        return default(TInput);
      }
    }

    public static TInput TryAction<TInput>(this Func<TInput> a, TInput DefaultValue)
    {
      try
      {
        return a();
      }
      catch
      {
        return DefaultValue;
      }
    }

    /// <summary>Adds the pair and returns the dictionary; a null dictionary is returned as is.</summary>
    public static Dictionary<TKey, TValue> AppendItem<TKey, TValue>(this Dictionary<TKey, TValue> o, TKey NewKey, TValue NewValue)
    {
      if (o != null)
        o.Add(NewKey, NewValue);
      return o;
    }

    /// <summary>Runs action on disposable and disposes it, even when action throws.</summary>
    public static void Using<T>(this T disposable, Action<T> action) where T : IDisposable
    {
      using (disposable)
        action(disposable);
    }
  }
}
