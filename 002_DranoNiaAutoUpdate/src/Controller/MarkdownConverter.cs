/*
 * Renders markdown text as HTML and wraps it in a fixed page with embedded CSS. ConvertToHTML
 * builds a Markdig pipeline with the UseDranoNiaExtensions extension set, renders the input
 * through it, and puts the resulting fragment in place of the {0} marker in TEMPLATE. The class
 * keeps no state between calls apart from the constant template. Any exception thrown while
 * building the pipeline or rendering is caught, and the caller gets an empty string.
 */
using System;
using Markdig;
using DranoNia.MarkdigExtension;

namespace DranoNia.AutoUpdate.Controller
{
  /// <summary>
  /// Converts markdown to HTML
  /// </summary>
  public static class MarkdownConverter
  {
    /// <summary>
    /// Page shell for the rendered fragment, which lands inside the single 600px table cell styled
    /// by td.overall. Attributes use single quotes so the verbatim string needs no escaped double
    /// quotes. The X-UA-Compatible meta tag asks Internet Explorer based renderers to use their
    /// newest document mode. The style block defines classes such as the button and label variants,
    /// and they only take effect on rendered HTML that carries those class names. The {0} marker
    /// must appear exactly once and nowhere inside the CSS.
    /// </summary>
    private const String TEMPLATE = @"<html>
        <head>
          <meta http-equiv='X-UA-Compatible' content='IE=edge' /> 
	        <meta charset='UTF-8'>
	        <style type='text/css'>
		        body {
			        -webkit-text-size-adjust: 100%;
			        -moz-text-size-adjust: 100%;
			        -ms-text-size-adjust: 100%;
		        }

		        p,
		        ul,
		        ol,
		        li {
			        margin-top: 10px;
			        margin-bottom: 10px;
		        }

		        ul,
		        ol,
		        li {
			        margin-right: 0;
			        padding-right: 0;
		        }

		        ul {
			        list-style-type: disc;
		        }

		        a {
			        color: #428bca;
			        text-decoration: underline;
		        }

		        span.MsoHyperlink {
			        mso-style-priority: 99;
			        color: inherit;
		        }

		        span.MsoHyperlinkFollowed {
			        mso-style-priority: 99;
			        color: inherit;
		        }

		        div,
		        button {
			        display: block !important;
		        }

		        table.overall {
			        background-color: #fff;
			        border-collapse: collapse;
			        width: 600px;
		        }
	            
		        td.overall {
			        color: #333;
			        font-family: Helvetica Neue, Helvetica, Arial, sans-serif;
			        font-size: 12px;
			        line-height: 20px;
		            }
	        
		        p {
		          margin: 10px 0;
		        }

		        a.buttonblue {
		          background-color: #428BCA;
		          border-radius: 6px;
		          border: 1px solid #357EBD;
		          color: #fff;
		          display: block;
		          font-family: Helvetica Neue, Helvetica, Arial, sans-serif;
		          font-size: 16px;
		          line-height: 1;
		          padding: 10px;
		          text-decoration: none;
		        }

		        a.buttongreen {
		          background-color: #5CB85C;
		          border-radius: 6px;
		          border: 1px solid #4CAE4C;
		          color: #fff;
		          display: block;
		          font-family: Helvetica Neue, Helvetica, Arial, sans-serif;
		          font-size: 16px;
		          line-height: 1;
		          padding: 10px;
		          text-decoration: none;
		        }

		        a.buttonred {
		          background-color: #D9534F;
		          border-radius: 6px;
		          border: 1px solid #D43F3A;
		          color: #fff;
		          display: block;
		          font-family: Helvetica Neue, Helvetica, Arial, sans-serif;
		          font-size: 16px;
		          line-height: 1;
		          padding: 10px;
		          text-decoration: none;
		        }

		        a.buttonyellow {
		          background-color: #F0AD4E;
		          border-radius: 6px;
		          border: 1px solid #EEA236;
		          color: #fff;
		          display: block;
		          font-family: Helvetica Neue, Helvetica, Arial, sans-serif;
		          font-size: 16px;
		          line-height: 1;
		          padding: 10px;
		          text-decoration: none;
		        }
	                
		        td.button {
		          border-collapse: collapse;
		          padding: 10px 0 10px;
		        }

		        td.buttoncontent {
		          background-color: #d9534f;
		          border-radius: 12px;
		          text-align: center;
		        }

		        td.imageborder {
		          border-collapse: collapse;
		          padding: 10px 0;
		        }

            td.imagecontent {
              background-color: #f5f5f5;
              border-collapse: collapse;
              border-radius: 4px;
              border: 1px solid #ddd;
              padding: 5px;
            }

            td.footnote {
              color: #333;
              font-family: Helvetica Neue, Helvetica, Arial, sans-serif;
              font-size: 14px;
              line-height: 20px;
              padding: 10px 5px 0;
            }

            img.picture {
		          border: 0;
		          display: block;
		        }

            img.illustration {
              border: 0;
              display: inline-block;
              vertical-align: middle;
            }
	        
		        h1 {
		          background-color: #e7e7e7;
		          border-bottom: 1px solid #d6d6d6;
		          border-top: 1px solid #d6d6d6;
		          font-size: 20px;
		          font-weight: 500;
		          line-height: normal;
		          margin: 30px 0;
		          padding: 5px 10px;
		        }
	        
		        h2 {
		          font-size: 16px;
		          font-weight: 500;
		          line-height: normal;
		          margin: 30px 0 10px;
		        }
	        
		        p.versions {
		          color: #999;
		          font-size: 85%;
		          letter-spacing: 0.5px;
		          line-height: 22px;
		          margin: 10px 0;
		        }
	        
		        span.labelaccess {
		          background-color: #B71721;
		          border-radius: 4px;
		          border: 2px solid #B71721;
		          color: #B71721;
		          font-size: 85%;
		          letter-spacing: 0.5px;
		          line-height: 22px;
		          margin: 10px 0
		        }
	        
		        span.labelblue {
		          background-color: #428BCA;
		          border-radius: 4px;
		          border: 2px solid #428BCA;
		          color: #428BCA;
		        }
	        
		        span.labelexcel {
		          background-color: #257247;
		          border-radius: 4px;
		          border: 2px solid #257247;
		          color: #257247;
		          font-size: 85%;
		          letter-spacing: 0.5px;
		          line-height: 22px;
		          margin: 10px 0
		        }      
	        
		        span.labelgreen {
		          background-color: #5CB85C;
		          border-radius: 4px;
		          border: 2px solid #5CB85C;
		          color: #5CB85C;
		        }
	        
		        span.labeloutlook {
		          background-color: #137AD3;
		          border-radius: 4px;
		          border: 2px solid #137AD3;
		          color: #137AD3;
		          font-size: 85%;
		          letter-spacing: 0.5px;
		          line-height: 22px;
		          margin: 10px 0	
		        }

		        span.labelpowerpoint {
		          background-color: #D0472D;
		          border-radius: 4px;
		          border: 2px solid #D0472D;
		          color: #D0472D;
		          font-size: 85%;
		          letter-spacing: 0.5px;
		          line-height: 22px;
		          margin: 10px 0
		        }
	        
		        span.labelred {
		          background-color: #D9534F;
		          border-radius: 4px;
		          border: 2px solid #D9534F;
		          color: #D9534F;
		        }

		        span.labelversion {
		          background-color: #666666;
		          border-radius: 4px;
		          border: 2px solid #666666;
		          color: #666666;
		          font-size: 85%;
		          letter-spacing: 0.5px;
		          line-height: 22px;
		          margin: 10px 0
		        }

		        span.labelword {
		          background-color: #2D5898;
		          border-radius: 4px;
		          border: 2px solid #2D5898;
		          color: #2D5898;
		          font-size: 85%;
		          letter-spacing: 0.5px;
		          line-height: 22px;
		          margin: 10px 0
		        }
	        
		        span.labelyellow {
		          background-color: #F0AD4E;
		          border-radius: 4px;
		          border: 2px solid #F0AD4E;
		          color: #2D5898;
		        }
		          
		        strong.highlight {
		          background-color: #fe8;
		          box-decoration-break: clone;
		          box-shadow: -2px 0 0 #fe8, 2px 0 0 #fe8;
		          font-weight: inherit;
		        }
          </style>
        </head>
        <body>
	        <table class='overall' cellspacing='0' cellpadding='0' border='0' width='600'>
		        <tr>
	            <td class='overall'>         
                {0}
			        </td>
		        </tr>
	        </table>
        </body>
      </html>";

    /// <summary>
    /// Returns the complete HTML page for the given markdown. For example, "# Title" renders to an
    /// h1 element holding Title, and the page comes back with that element in the table cell. Empty
    /// markdown still produces the full template with an empty cell. String.Empty is therefore
    /// returned only when an exception occurred.
    /// </summary>
    public static String ConvertToHTML(String markdown)
    {
      // The try block covers both pipeline construction and rendering, so a failure in either one
      // ends in the same empty result.
      try
      {
        // A new pipeline is built on every call. Rendering therefore always uses the current
        // extension configuration, at the cost of rebuilding it each time.
        MarkdownPipeline pipeline = new MarkdownPipelineBuilder()
          .UseDranoNiaExtensions() // Configure the pipeline with the extensions you need
          .Build();

        // String.Replace is used instead of String.Format because Format would read every brace in
        // the CSS as a format item and throw. Replace scans only the template, so a "{0}" inside
        // the rendered markdown is inserted as is and not replaced again.
        return TEMPLATE.Replace("{0}", Markdown.ToHtml(markdown, pipeline));
      }
      catch (Exception)
      {
        // The exception is discarded without being logged. Callers have to treat an empty return
        // value as the only signal that rendering failed.
        return String.Empty;
      }
    }
  }
}
