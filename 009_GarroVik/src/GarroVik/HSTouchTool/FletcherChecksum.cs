/*
 * Computes Fletcher-16, -32 or -64 checksums over a byte array or an ASCII string. Input is cut
 * into big-endian blocks of half the checksum width, and two running sums are kept modulo 2^(half
 * width)-1. The result is either both sums packed together or two derived check values.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace GarroVik.HSTouchTool
{
    public class FletcherChecksum
    {
        public enum EFletcherAlgorithm { FLETCHER_16 = 16, FLETCHER_32=32, FLETCHER_64=64 };

        /// <summary>
        /// Packs bytes big-endian into blocks of blockSize bytes; a short final block is not
        /// padded, so for blockSize 2 the bytes 01 02 03 yield 0x0102 then 0x03.
        /// </summary>
        private IEnumerable<UInt64> Blockify(byte[] inputAsBytes, Int32 blockSize)
        {
            Int32 Position = 0;
            UInt64 block = 0;
            while (Position < inputAsBytes.Length)
            {
                block = (block << 8) | inputAsBytes[Position];
                Position++;
                if (Position % blockSize == 0 || Position == inputAsBytes.Length)
                {
                    yield return block;
                    block = 0;
                }
            }
        }

        /// <summary>
        /// Calculates the Fletcher Checksums of a given array of bytes.
        /// </summary>
        /// <param name="inputAsBytes">The blob to run the checksum on.</param>
        /// <param name="n">Divisible by 16, generally 16, 32, or 64.</param>
        /// <returns>A 16, 32, or 64 bit unsigned value depending on N.</returns>
        public UInt64 GetChecksum(byte[] inputAsBytes, EFletcherAlgorithm n, Boolean returnCheckBytes = false)
        {
            // Half the width in bytes is 1, 2 or 4, giving a modulo of 255, 65535 or 4294967295.
            var partLength = (Int32)n / 16;
            var modulo = (UInt64)Math.Pow(2, 8 * partLength) - 1;
            UInt64 sumA = 0;
            UInt64 sumB = 0;
            foreach (var block in Blockify(inputAsBytes, partLength))
            {
                sumA = (sumA + block) % modulo;
                sumB = (sumB + sumA) % modulo;
            }
            if (!returnCheckBytes)
            {
                // sumB sits above sumA; for bytes 01 02 with FLETCHER_16, sumA goes 1 then 3 and
                // sumB 1 then 4, giving 0x0403, while empty input returns 0.
                return (sumA + (sumB * (modulo + 1)));
            }
            UInt64 c0 = modulo - ((sumA + sumB) % modulo);
            UInt64 c1 = modulo - ((sumA + c0) % modulo);
            return (c0<<(8 * partLength) | c1);

        }
        public UInt64 GetChecksum(String inputWord, EFletcherAlgorithm n, Boolean returnCheckBytes = false)
        {
            byte[] inputAsBytes = System.Text.Encoding.ASCII.GetBytes(inputWord);
            return GetChecksum(inputAsBytes, n, returnCheckBytes);
        }
    }
}
