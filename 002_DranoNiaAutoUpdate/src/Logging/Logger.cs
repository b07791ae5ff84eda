using System;
using System.IO;

namespace DranoNia.Logging {

    /// <summary>
    /// Appends time-stamped lines to a log file, keeping only messages at or above the level the
    /// logger was made with (Debug &lt; Info &lt; Error). Logging never throws.
    /// </summary>
    public class Logger {

        #region Enums

        public enum LoggingLevel {
            Debug,
            Info,
            Error
        }

        #endregion

        #region Variables

        private LoggingLevel m_level;
        private string m_path;
        private readonly object m_lock = new object();

        #endregion

        #region Constructors

        public Logger( string path, LoggingLevel level ) {
            m_path = path;
            m_level = level;
        }

        #endregion

        #region Methods

        public void Debug( string message ) {
            Write( LoggingLevel.Debug, message );
        }

        public void Info( string message ) {
            Write( LoggingLevel.Info, message );
        }

        public void Error( Exception e ) {
            Write( LoggingLevel.Error, e == null ? string.Empty : e.ToString() );
        }

        private void Write( LoggingLevel level, string message ) {
            try {
                if( level >= m_level ) {
                    lock( m_lock ) {
                        File.AppendAllText( m_path, DateTime.Now.ToString( "yyyy-MM-dd HH:mm:ss" ) + " [" + level + "] " + message + Environment.NewLine );
                    }
                }
            } catch( Exception ) {
                // A log that cannot be written must not break the caller.
            }
        }

        #endregion
    }
}
