/*
 * Checks that a Logger at Info level skips Debug messages and writes the line format it produces.
 */
using System;
using System.IO;
using DranoNia.Logging;
using Xunit;

namespace DranoNia.AutoUpdate.Tests {

    public class LoggerTests {

        [Fact]
        public void WritesAtAndAboveItsLevelOnly() {
            string path = Path.GetTempFileName();

            try {
                // At Info level, only the Info and Error calls below write, which gives the two
                // expected lines.
                Logger logger = new Logger( path, Logger.LoggingLevel.Info );
                logger.Debug( "debug line" );
                logger.Info( "info line" );
                logger.Error( new InvalidOperationException( "error line" ) );

                string[] lines = File.ReadAllLines( path );
                Assert.Equal( 2, lines.Length );
                Assert.Matches( @"^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2} \[Info\] info line$", lines[0] );
                // Error writes the exception's ToString, so the line starts with the type name and
                // message.
                Assert.Contains( "[Error] System.InvalidOperationException: error line", lines[1] );
            } finally {
                File.Delete( path );
            }
        }
    }
}
