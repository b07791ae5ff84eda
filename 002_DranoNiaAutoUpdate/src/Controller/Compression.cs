/*
 * Converts byte arrays to raw Deflate data and back, entirely in memory. Each method wraps its
 * input in a MemoryStream, pipes it through a DeflateStream and returns the other stream's
 * contents as a new array. Output of CompressBytes decompresses to the original bytes.
 */
using System;
using System.IO;
using System.IO.Compression; // .NET Framework 4.5

namespace DranoNia.AutoUpdate.Controller
{
    internal static class Compression
    {
        #region Compress/Decompress : Deflate  

        /// <param name="rawBytes">Tableau des octets bruts à compresser</param>
        public static byte[] CompressBytes(byte[] rawBytes)
        {
            try
            {
                using (var rawStream = new MemoryStream(rawBytes))
                using (var compressedStream = new MemoryStream())
                using (var compressedzipStream = new DeflateStream(compressedStream, CompressionMode.Compress))
                {
                    rawStream.CopyTo(compressedzipStream);
                    // Closing the DeflateStream writes the final compressed block; reading
                    // compressedStream before this would return truncated data. ToArray still
                    // works on the closed MemoryStream.
                    compressedzipStream.Close();
                    return compressedStream.ToArray(); // Rend les octets compressés
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }

        /// <param name="compressedBytes">Tableau des octets à décompresser</param>
        public static byte[] DecompressBytes(byte[] compressedBytes)
        {
            try
            {
                using (var compressStream = new MemoryStream(compressedBytes))
                using (var rawStream = new MemoryStream())
                using (var zipStream = new DeflateStream(compressStream, CompressionMode.Decompress))
                {
                    // Copies all inflated bytes into rawStream; malformed Deflate input makes the
                    // copy throw, and the catch passes that exception to the caller.
                    zipStream.CopyTo(rawStream);
                    return rawStream.ToArray(); // Rend les octets décompressés
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }


        #endregion
    }
}
