/*
 * Checks that MarkdownConverter places rendered Markdown inside its HTML template and returns an
 * empty string for null.
 */
using DranoNia.AutoUpdate.Controller;
using Xunit;

namespace DranoNia.AutoUpdate.Tests {

    public class MarkdownConverterTests {

        [Fact]
        public void MarkdownLandsAsHtmlInTheTemplate() {
            string html = MarkdownConverter.ConvertToHTML( "# Recent changes\n\n[Buy now](https://shop.example){.buttongreen}" );

            Assert.Contains( "<table class='overall'", html );
            Assert.Contains( "<h1>Recent changes</h1>", html );
            // The {.buttongreen} attribute becomes the link's class.
            Assert.Contains( "<a href=\"https://shop.example\" class=\"buttongreen\">Buy now</a>", html );
            // Shows that the template's placeholder was replaced.
            Assert.DoesNotContain( "{0}", html );
        }

        [Fact]
        public void NullInputGivesAnEmptyString() {
            Assert.Equal( string.Empty, MarkdownConverter.ConvertToHTML( null ) );
        }
    }
}
