/*
 * Tests the byte handling of Cryption and Compression, and the check that refuses an unsigned
 * setup.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using DranoNia.AutoUpdate.Controller;
using Xunit;

namespace DranoNia.AutoUpdate.Tests {

    public class CryptionTests {

        /// <summary>
        /// The same phrase three times gives a fixed plain input for all tests.
        /// </summary>
        private static readonly byte[] RAW = Encoding.ASCII.GetBytes( "1.2.3.4 skipped, 1.2.3.4 skipped, 1.2.3.4 skipped" );

        [Fact]
        public void CompressedEncryptedBytesComeBackWithTheSameProductCode() {
            byte[] stored = Cryption.EncryptBytes( Compression.CompressBytes( RAW ), "PRODUCT" );

            // Shows that the stored bytes are not the plain input.
            Assert.NotEqual( RAW, stored );
            Assert.Equal( RAW, Compression.DecompressBytes( Cryption.DecryptBytes( stored, "PRODUCT" ) ) );
        }

        [Fact]
        public void DecryptingWithAnotherProductCodeFails() {
            byte[] stored = Cryption.EncryptBytes( RAW, "PRODUCT" );
            byte[] read = null;

            try {
                // With another product code, decryption either throws or returns other bytes; in
                // both cases read is not RAW, because it stays null on a throw.
                read = Cryption.DecryptBytes( stored, "OTHER" );
            } catch( CryptographicException ) {
                // Wrong key: the padding check refuses nearly always.
            }

            Assert.NotEqual( RAW, read );
        }

        [Fact]
        public void UnsignedSetupIsNotAccepted() {
            string path = Path.GetTempFileName();
            bool accepted;

            try {
                File.WriteAllBytes( path, Encoding.ASCII.GetBytes( "MZ not a signed setup" ) );
                try {
                    // An exception from the check counts as a refusal, as in
                    // SetupInstaller.IsSignatureAccepted.
                    accepted = Cryption.CheckCertificate( path );
                } catch( Exception ) {
                    accepted = false;
                }
            } finally {
                File.Delete( path );
            }

            Assert.False( accepted );
        }
    }
}
