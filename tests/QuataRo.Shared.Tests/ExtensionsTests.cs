/*
 * Exercises the Serializer XML extensions and the string helpers from QuataRo.Shared.Extensions.
 * Settings is the round-trip target: it is written to a string and to a temporary file and read
 * back, writing into a missing folder returns false, and unreadable XML throws. The string tests
 * fix IsLike's wildcard rules, where SubstringUntil and SubstringFrom cut at the first marker,
 * IsNumeric's digits-only rule and the whitespace and date checks.
 */
using System;
using System.IO;
using QuataRo.Shared.Extensions;
using Xunit;

namespace SharedLibraryTests
{
  public class Settings
  {
    public string Host { get; set; }
    public int Port { get; set; }
    public LogLevels Level { get; set; }
  }

  public class SerializerTests
  {
    [Fact]
    public void XmlRoundTripsThroughStringAndFile()
    {
      // Host holds XML-special characters, so the round trip shows that they are escaped on
      // writing and restored on reading.
      var s = new Settings { Host = "h<&>", Port = 21, Level = LogLevels.Warnings };

      Settings back = new Settings().FromXml(s.ToXml());
      Assert.Equal(("h<&>", 21, LogLevels.Warning), (back.Host, back.Port, back.Level));

      // The form callers use on a target typed as object.
      Assert.Equal(21, ((object)new Settings()).FromXml<Settings>(s.ToXml()).Port);

      // The file is deleted in finally, so a failed assertion still removes it.
      string file = Path.GetTempFileName();
      try
      {
        Assert.True(s.ToXmlFile(file));
        Assert.Equal("h<&>", Serializer.FromXmlFile(new Settings(), file).Host);
      }
      finally
      {
        File.Delete(file);
      }
    }

    [Fact]
    public void WritingFailsWithFalseAndReadingBadXmlThrows()
    {
      Assert.False(new Settings().ToXmlFile(Path.Combine(Path.GetTempPath(), "no-such-dir-" + Guid.NewGuid(), "x.xml")));
      // Port is an int, so the text x cannot be read into it.
      Assert.ThrowsAny<InvalidOperationException>(() => new Settings().FromXml("<Settings><Port>x</Port></Settings>"));
    }
  }

  public class StringExtensionTests
  {
    /// <summary>
    /// In these cases # matches one digit, ? one character, * any run and [!A] one character other
    /// than A, while + is literal. A null input fails even against *, and an empty input with an
    /// empty pattern also gives false.
    /// </summary>
    [Theory]
    [InlineData("12:30:05", "##:##:##", true)]
    [InlineData("1:30", "##:##", false)]
    [InlineData("A42xyz", "A#*", true)]
    [InlineData("B42", "[!A]##", true)]
    [InlineData("A42", "[!A]##", false)]
    [InlineData("ab", "a?", true)]
    [InlineData("a.b", "a?b", true)]
    [InlineData("x+y", "x+y", true)]
    [InlineData(null, "*", false)]
    [InlineData("", "", false)]
    public void IsLikeFollowsVbLike(string input, string pattern, bool expected)
    {
      Assert.Equal(expected, input.IsLike(pattern));
    }

    [Fact]
    public void SubstringHelpersCutAtTheFirstMarker()
    {
      Assert.Equal("123", "123@host;x".SubstringUntil("@"));
      Assert.Equal("host;x", "123@host;x".SubstringFrom("@"));
      // When the marker is absent, SubstringFrom returns the whole value.
      Assert.Equal("SIP/201", "SIP/201".SubstringFrom("FMPR-"));
      Assert.Equal("host", "host".SubstringUntil(":"));
      // A marker at the very start keeps the whole value.
      Assert.Equal("#45", "#45".SubstringUntil("#"));
      Assert.Null(((string)null).SubstringFrom("@"));
    }

    [Fact]
    public void IsNumericAcceptsDigitsOnly()
    {
      Assert.True("0042".IsNumeric());
      Assert.False("-1".IsNumeric());
      Assert.False("1.5".IsNumeric());
      Assert.False(" 7".IsNumeric());
      Assert.False(((string)null).IsNumeric());
      Assert.True(" \t".IsNullOrWhitespace());
      Assert.False(" x".IsNullOrWhitespace());
      Assert.True("2024-01-31".IsDate());
      Assert.False("31st".IsDate());
    }
  }
}
