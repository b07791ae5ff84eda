/*
 * Reads a sample server feed with DataContractJsonSerializer and checks that each JSON member
 * reaches its property.
 */
using System.IO;
using System.Runtime.Serialization.Json;
using System.Text;
using DranoNia.AutoUpdate.Model;
using Xunit;

namespace DranoNia.AutoUpdate.Tests {

    public class ServerResponseTests {

        [Theory]
        [InlineData( 0, 1 )]
        [InlineData( 400, 365 )]
        public void FeedIsReadByItsMemberNamesWithIntervalKeptInRange( int interval, int expected ) {
            // The JSON uses camelCase member names, while the properties are PascalCase, so the
            // data contract must map the names.
            string json = "{\"version\":\"1.0\",\"status\":\"OK\",\"interval\":" + interval + ",\"advertisement\":\"Ad\",\"releases\":[{\"versionNumber\":\"2.0.0.1\",\"creationTime\":\"2024-03-07 10:00:00\",\"fileSize\":1234,\"releaseNotes\":\"## Fixed\",\"downloadURL\":\"https://download.example/setup.exe\"}]}";
            ServerResponse response;

            using( MemoryStream ms = new MemoryStream( Encoding.UTF8.GetBytes( json ) ) ) {
                response = ( ServerResponse )new DataContractJsonSerializer( typeof( ServerResponse ) ).ReadObject( ms );
            }

            Assert.Equal( "1.0", response.Version );
            Assert.Equal( "OK", response.Status );
            Assert.Equal( expected, response.Interval );
            Assert.Equal( "Ad", response.Advertisement );
            ServerResponse.Release release = Assert.Single( response.Releases );
            Assert.Equal( "2.0.0.1", release.VersionNumber );
            // CreationTime is expected back as the same string, not parsed into a date.
            Assert.Equal( "2024-03-07 10:00:00", release.CreationTime );
            // The whole number 1234 has to come back unchanged as FileSize.
            Assert.Equal( 1234, release.FileSize );
            Assert.Equal( "## Fixed", release.ReleaseNotes );
            Assert.Equal( "https://download.example/setup.exe", release.DownloadURL );
        }
    }
}
