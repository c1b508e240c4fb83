/*
 * Creates random GUID strings in a chosen layout: GetGuidFormat turns a GuidFormats value into a
 * Guid.ToString specifier, GenerateGuid formats one new GUID with it, and GenerateMultipleGuids
 * repeats that and joins the results line by line.
 */
using System;
using System.Text;

namespace Guids {
  public enum GuidFormats {
    None = 0,
    Dashes = 1,
    CurlyBraces = 2,
    Parentheses = 3,
    Hexadecimal = 4                                   
  }
  
  public static class GuidGenerator {
    public static string GetGuidFormat(GuidFormats guidFormats) {
        switch (guidFormats) {        
          case GuidFormats.None:
            return "N";
          case GuidFormats.Dashes:
            return "D";
          case GuidFormats.Parentheses:
            return "P";
          case GuidFormats.Hexadecimal:
            return "X";       
          // CurlyBraces has no case of its own, so it lands here with any undefined enum value and
          // gets "B".
          default:
            return "B";
        }
    }
    
    public static string GenerateGuid(GuidFormats guidFormat = GuidFormats.CurlyBraces, bool upperCase = false) {
      string format = GetGuidFormat(guidFormat);
      string guid = Guid.NewGuid().ToString(format);

      if (upperCase) {
        // Guid.ToString writes lowercase hex, so this is the only path to capital letters.
        guid = guid.ToUpper();
      }
      return guid;
    }
    
    public static string GenerateMultipleGuids(int count, GuidFormats guidFormat = GuidFormats.CurlyBraces, bool upperCase = false) {
      if (count < 1) {
        throw new ArgumentOutOfRangeException("count", "count must be greater than 0");
      }

      StringBuilder sb = new StringBuilder();

      for (int i = 1; i <= count; i++) {
        string guid = GenerateGuid(guidFormat, upperCase);
        // With count 3 there are two AppendLine calls and then one Append, so the output has two
        // line breaks and no trailing newline.
        if (i == count) {
          sb.Append(guid);  
        }
        else {
          sb.AppendLine(guid);  
        }
      }

      return sb.ToString();
    }
  }
}
