/*
 * Static helpers that turn byte arrays into a hex string or into integers. The unsigned readers
 * take bytes most significant first, starting at an offset, and throw when the array is too short.
 */
using System.Linq;
using System.Text;

public class NetworkConverter
{
  public static string GetHexString(byte[] Bytes)
  {
    if (Bytes == null)
      return string.Empty;
    StringBuilder stringBuilder = new StringBuilder();
    foreach (byte num in Bytes)
    {
      // Appends the high nibble first: byte 60 gives index 3 and then index 12, so the output is
      // "3C".
      stringBuilder.Append("0123456789ABCDEF"[num >> 4]);
      stringBuilder.Append("0123456789ABCDEF"[num & 15]);
    }
    return stringBuilder.ToString();
  }

  public static uint BytesToUInt32(byte[] bytes, int startOffset = 0)
  {
    uint num = 0;
    for (short index = 0; index < 4; ++index)
      num += (uint) bytes[startOffset + index] << 8 * (3 - index);
    return num;
  }

  public static ulong BytesToUInt64(byte[] bytes, int startOffset = 0)
  {
    ulong num = 0;
    for (short index = 0; index < 8; ++index)
      num += (ulong) bytes[startOffset + index] << 8 * (7 - index);
    return num;
  }

  public static ushort BytesToUInt16(byte[] bytes, int startOffset = 0)
  {
    int num = bytes[startOffset] << 8;
    return (ushort) (num + bytes[startOffset + 1]);
  }

  public static int BytesToInt32(byte[] bytes)
  {
    // Reads bytes[0..3] least significant first, with 128 subtracted from the top byte:
    // {1,0,0,128} gives 0 + 0 + 0 + 1 = 1.
    int num = (bytes[3] - 128) * 16777216 + bytes[2] * 65536;
    return num + bytes[1] * 256 + bytes[0];
  }
}
