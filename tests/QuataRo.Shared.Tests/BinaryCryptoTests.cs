/*
 * Checks that the big-endian converter reads the most significant byte first and rejects reads
 * that run past the array end. It also checks that a hash from the shared Crypto class is accepted
 * by ASP.NET Core Identity's PasswordHasher for the right password, rejected when only the letter
 * case differs, and different each time.
 */
using System;
using Microsoft.AspNetCore.Identity;
using QuataRo.Shared.Binary;
using Xunit;

namespace SharedLibraryTests
{
  public class EndianBitConverterTests
  {
    [Fact]
    public void BigReadsMostSignificantByteFirst()
    {
      byte[] data = { 0x00, 0x00, 0x01, 0x02, 0xFF, 0x00, 0x00, 0x00, 0x00, 0x01 };
      // The bytes 00 00 01 02 give 0x00000102, which is 258.
      Assert.Equal(258u, EndianBitConverter.Big.ToUInt32(data, 0));
      Assert.Equal((ushort)0x0102, EndianBitConverter.Big.ToUInt16(data, 2));
      Assert.Equal(0x0102FF0000000001UL, EndianBitConverter.Big.ToUInt64(data, 2));
      Assert.Equal("01-02-FF", EndianBitConverter.ToString(new byte[] { 1, 2, 255 }, 0));
      // Offset 7 leaves 3 of the 4 bytes a UInt32 needs in this 10-byte array.
      Assert.Throws<ArgumentOutOfRangeException>(() => EndianBitConverter.Big.ToUInt32(data, 7));
    }
  }

  public class HashPasswordTests
  {
    [Fact]
    public void WebSignInVerifiesTheHash()
    {
      string hash = QuataRo.Shared.Crypto.Crypto.HashPassword("s3cret", 1000);
      var hasher = new PasswordHasher<object>();

      Assert.NotEqual(PasswordVerificationResult.Failed, hasher.VerifyHashedPassword(null, hash, "s3cret"));
      Assert.Equal(PasswordVerificationResult.Failed, hasher.VerifyHashedPassword(null, hash, "S3cret"));
      // Hashing the same input twice gives different text, so the hash includes a random part that
      // verification reads back from it.
      Assert.NotEqual(hash, QuataRo.Shared.Crypto.Crypto.HashPassword("s3cret", 1000));
    }
  }
}
