using System;
using System.Linq;
using Microsoft.Win32;

namespace DranoNia.AutoUpdate.Controller {

    /// <summary>
    /// Office and Windows versions as Windows records them in the registry, for the user agent.
    /// </summary>
    internal static class SystemInformations {

        #region Constants

        private const string UNKNOWN = "unknown";

        #endregion

        #region Methods

        /// <summary>
        /// Click-to-Run Office records its full version under ClickToRun\Configuration; an MSI
        /// Office records an InstallRoot under its version key (e.g. "16.0"). Both registry views
        /// are searched, so a 32-bit Office on 64-bit Windows is found as well.
        /// </summary>
        public static string GetOfficeVersion() {
            try {
                foreach( RegistryView view in new[] { RegistryView.Registry64, RegistryView.Registry32 } ) {
                    using( RegistryKey hive = RegistryKey.OpenBaseKey( RegistryHive.LocalMachine, view ) )
                    using( RegistryKey office = hive.OpenSubKey( @"SOFTWARE\Microsoft\Office" ) ) {
                        if( office == null ) {
                            continue;
                        }

                        using( RegistryKey clickToRun = office.OpenSubKey( @"ClickToRun\Configuration" ) ) {
                            if( clickToRun != null && clickToRun.GetValue( "VersionToReport" ) is string version && version.Length > 0 ) {
                                return "Office " + version;
                            }
                        }

                        foreach( string name in office.GetSubKeyNames().Where( n => Version.TryParse( n, out _ ) ).OrderByDescending( n => Version.Parse( n ) ) ) {
                            using( RegistryKey installRoot = office.OpenSubKey( name + @"\Common\InstallRoot" ) ) {
                                if( installRoot != null && installRoot.GetValue( "Path" ) != null ) {
                                    return "Office " + name;
                                }
                            }
                        }
                    }
                }
            } catch( Exception ) {
                // Falls through to unknown.
            }

            return UNKNOWN;
        }

        /// <summary>
        /// Version and build from Windows NT\CurrentVersion (CurrentMajorVersionNumber since
        /// Windows 10, CurrentVersion before), with the bitness of the operating system.
        /// </summary>
        public static string GetWindowsVersion() {
            const string KEY = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion";

            try {
                object major = Registry.GetValue( KEY, "CurrentMajorVersionNumber", null );
                object minor = Registry.GetValue( KEY, "CurrentMinorVersionNumber", null );
                object version = major != null && minor != null ? major + "." + minor : Registry.GetValue( KEY, "CurrentVersion", null );
                object build = Registry.GetValue( KEY, "CurrentBuildNumber", null );

                if( version != null ) {
                    return "Windows NT " + version + ( build != null ? "." + build : string.Empty ) + ( Environment.Is64BitOperatingSystem ? "; 64-bit" : "; 32-bit" );
                }
            } catch( Exception ) {
                // Falls through to unknown.
            }

            return UNKNOWN;
        }

        #endregion
    }
}
