/*
 * Holds one product's details as a plain mutable record: name, path, code, version and Office
 * application, plus the ServerClient it belongs to. The constructor stores every value as given.
 */
using System;

namespace DranoNia.AutoUpdate.Controller
{
    internal class ProductInformations
    {
        #region Vars

        private string m_code;
        private string m_fullPath;
        private string m_name;
        private ServerClient.OfficeApplicationNames m_officeApplication;
        /// <summary>
        /// Back-reference to the owning ServerClient; only the constructor sets it, and no property
        /// exposes it.
        /// </summary>
        private ServerClient m_parent;
        private Version m_version;
        #endregion Vars

        #region Constructor

        /// <summary>
        /// No argument is checked, so null strings or a null version are stored unchanged.
        /// </summary>
        public ProductInformations(ServerClient parent, string name, string fullPath, ServerClient.OfficeApplicationNames officeApplication, string code, Version version)
        {
            m_name = name;
            m_fullPath = fullPath;
            m_officeApplication = officeApplication;
            m_parent = parent;
            m_code = code;
            m_version = version;
        }

        #endregion Constructor

        #region Properties

        public string Code { get => m_code; set => m_code = value; }
        public string FullPath { get => m_fullPath; set => m_fullPath = value; }
        public string Name { get => m_name; set => m_name = value; }
        public ServerClient.OfficeApplicationNames OfficeApplication { get => m_officeApplication; set => m_officeApplication = value; }
        public Version Version { get => m_version; set => m_version = value; }
        #endregion Properties
    }
}
