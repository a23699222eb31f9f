using System;
using System.Security.Cryptography;

namespace PELTENOR.Shared
{
    /// <summary>
    /// Builds time-ordered identifiers: values created in later milliseconds compare greater
    /// byte-wise, while ones within the same millisecond are ordered only by random bits.
    /// </summary>
    public static class Uuid
    {
        private static readonly RandomNumberGenerator Rng = RandomNumberGenerator.Create();

        public static Guid NewUuidV7()
        {
            long ms = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds();
            // A negative value would wrap into the top timestamp bytes and break ordering, so it
            // is refused.
            if (ms < 0) throw new InvalidOperationException("Clock is before Unix epoch.");

            // Build bytes in UUIDv7 layout:
            // bytes[0..5]  = 48-bit timestamp ms (big-endian)
            // bytes[6]     = version 7 nibble in high 4 bits
            // bytes[7]     = random
            // bytes[8]     = RFC 4122 variant in top bits (10xxxxxx)
            // bytes[9..15] = random

            byte[] bytes = new byte[16];

            // 48-bit timestamp (big-endian).
            bytes[0] = (byte)((ms >> 40) & 0xFF);
            bytes[1] = (byte)((ms >> 32) & 0xFF);
            bytes[2] = (byte)((ms >> 24) & 0xFF);
            bytes[3] = (byte)((ms >> 16) & 0xFF);
            bytes[4] = (byte)((ms >> 8) & 0xFF);
            bytes[5] = (byte)(ms & 0xFF);

            // Fills bytes 6 through 15; the version and variant bits are then overwritten, leaving
            // 74 random bits.
            Rng.GetBytes(bytes, 6, 10);

            // Version 7: set high nibble of byte 6 to 0x7 (0111 = 7)
            bytes[6] = (byte)((bytes[6] & 0x0F) | 0x70);

            // Variant: RFC 4122 — top two bits of byte 8 must be 10
            bytes[8] = (byte)((bytes[8] & 0x3F) | 0x80);

            // Construct Guid using the standard byte order. .NET's
            // Guid(byte[]) constructor reorders bytes for the first
            // three fields (little-endian). We bypass that by using
            // the explicit (int,short,short,byte...) overload which
            // takes already-extracted fields.
            int field0 = (bytes[0] << 24) | (bytes[1] << 16) | (bytes[2] << 8) | bytes[3];
            // The short casts keep the bit pattern even when the high byte is 0x80 or above, so
            // field values past 32767 become negative without losing bits.
            short field1 = (short)((bytes[4] << 8) | bytes[5]);
            short field2 = (short)((bytes[6] << 8) | bytes[7]);

            // Passing fields rather than a byte array keeps the printed form equal to the
            // big-endian layout, e.g. the "7" appearing as the first digit of the third group.
            return new Guid(
                a: field0,
                b: field1,
                c: field2,
                d: bytes[8],
                e: bytes[9],
                f: bytes[10],
                g: bytes[11],
                h: bytes[12],
                i: bytes[13],
                j: bytes[14],
                k: bytes[15]);
        }
    }
}
