using System;

namespace QuataRo.Shared.Binary
{
  /// <summary>
  /// Reads numbers from byte arrays in a fixed byte order, whatever the machine's order is.
  /// </summary>
  public sealed class EndianBitConverter
  {
    /// <summary>Network byte order: the most significant byte first.</summary>
    public static readonly EndianBitConverter Big = new EndianBitConverter();

    private EndianBitConverter()
    {
    }

    /// <summary>Hexadecimal pairs joined by hyphens, e.g. "0A-FF", from startIndex on.</summary>
    public static string ToString(byte[] value, int startIndex) => BitConverter.ToString(value, startIndex);

    public ushort ToUInt16(byte[] value, int startIndex) => (ushort)Read(value, startIndex, 2);

    public uint ToUInt32(byte[] value, int startIndex) => (uint)Read(value, startIndex, 4);

    public ulong ToUInt64(byte[] value, int startIndex) => Read(value, startIndex, 8);

    private static ulong Read(byte[] value, int startIndex, int count)
    {
      if (value == null)
        throw new ArgumentNullException(nameof(value));
      if (startIndex < 0 || startIndex > value.Length - count)
        throw new ArgumentOutOfRangeException(nameof(startIndex));
      ulong result = 0;
      for (int i = 0; i < count; i++)
        result = (result << 8) | value[startIndex + i];
      return result;
    }
  }
}
