/*
 * Checks the text GuidGenerator returns. Each GuidFormats value is matched against an anchored
 * pattern, and the tests also cover upper case, several GUIDs joined by Environment.NewLine, and a
 * count of zero being rejected.
 */
using System;
using System.Text.RegularExpressions;
using Guids;
using Xunit;

namespace Enterprise.Tests
{
  public class GuidGeneratorTests
  {
    /// <summary>
    /// (GuidFormats)99 is not a named value, and the test expects it to give the braced layout that
    /// CurlyBraces gives.
    /// </summary>
    [Theory]
    [InlineData(GuidFormats.None, @"^[0-9a-f]{32}$")]
    [InlineData(GuidFormats.Dashes, @"^[0-9a-f]{8}-([0-9a-f]{4}-){3}[0-9a-f]{12}$")]
    [InlineData(GuidFormats.CurlyBraces, @"^\{[0-9a-f]{8}-([0-9a-f]{4}-){3}[0-9a-f]{12}\}$")]
    [InlineData(GuidFormats.Parentheses, @"^\([0-9a-f]{8}-([0-9a-f]{4}-){3}[0-9a-f]{12}\)$")]
    [InlineData(GuidFormats.Hexadecimal, @"^\{0x[0-9a-f]{8},0x[0-9a-f]{4},0x[0-9a-f]{4},\{(0x[0-9a-f]{2},){7}0x[0-9a-f]{2}\}\}$")]
    [InlineData((GuidFormats)99, @"^\{[0-9a-f]{8}-([0-9a-f]{4}-){3}[0-9a-f]{12}\}$")]
    public void OneGuidHasTheAskedLayout(GuidFormats format, string pattern)
    {
      Assert.Matches(pattern, GuidGenerator.GenerateGuid(format));
    }

    [Fact]
    public void UpperCaseGivesNoLowerCaseHexDigits()
    {
      string guid = GuidGenerator.GenerateGuid(GuidFormats.Dashes, true);
      Assert.Matches(@"^[0-9A-F]{8}-([0-9A-F]{4}-){3}[0-9A-F]{12}$", guid);
    }

    [Fact]
    public void SeveralGuidsAreJoinedByLineBreaksWithoutTrailingBreak()
    {
      string text = GuidGenerator.GenerateMultipleGuids(3, GuidFormats.None);
      string[] lines = text.Split(new[] { Environment.NewLine }, StringSplitOptions.None);
      Assert.Equal(3, lines.Length);
      Assert.All(lines, l => Assert.Matches(@"^[0-9a-f]{32}$", l));
      // Only the first two lines are compared, so this shows that two calls in a row differ, not
      // that all three lines are distinct.
      Assert.NotEqual(lines[0], lines[1]);
      Assert.False(text.EndsWith(Environment.NewLine));
    }

    [Fact]
    public void CountBelowOneIsRejected()
    {
      var ex = Assert.Throws<ArgumentOutOfRangeException>(() => GuidGenerator.GenerateMultipleGuids(0));
      Assert.Equal("count", ex.ParamName);
    }
  }
}
