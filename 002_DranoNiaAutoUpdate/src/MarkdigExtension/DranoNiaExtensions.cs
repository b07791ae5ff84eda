using Markdig;

namespace DranoNia.MarkdigExtension {

    /// <summary>
    /// The Markdig extensions the release notes need to reach the CSS classes of
    /// MarkdownConverter's template.
    /// </summary>
    public static class DranoNiaExtensions {

        #region Methods

        /// <summary>
        /// Turns on generic attributes, so that {.labelgreen} after an element sets its class.
        /// </summary>
        public static MarkdownPipelineBuilder UseDranoNiaExtensions( this MarkdownPipelineBuilder pipeline ) {
            return pipeline.UseGenericAttributes();
        }

        #endregion
    }
}
