/*
 * Registers the folder and file business types under the URIs it is given, and keeps those URIs so
 * that Dispose can unregister them. Both Add methods take the same steps in the same order:
 * register the type with the shared caption, add its custom properties, hook the property-dialog
 * events, then modify its properties. Dispose unregisters only the URIs that were set, releases
 * both type objects and clears all four fields, so a second call finds null URIs and unregisters
 * nothing twice.
 */
using System;
using Elnerex.MindManager.Interop;

namespace Elnerex.WebDAVFileExplorer
{
    /// <summary>
    /// Registers the folder and file business types with the host and unregisters them on Dispose.
    /// </summary>
    partial class FileExplorerBusinessType
    {
        /// <summary>
        /// Null until AddFolderBusinessType runs and again after Dispose; Dispose tests it to
        /// decide whether the folder type needs unregistering.
        /// </summary>
        private string m_folderUri;
        private string m_fileUri;

        internal BusinessType AddFolderBusinessType(string pUri)
        {
            m_folderUri = pUri;
            m_WebDAVFolderBusinessType = m_app.BusinessTypeRegistry.RegisterBusinessType(pUri, Commons.GetResourceString("fileExplorerCaption"));
            // Runs only after the field above is assigned, because this call takes no argument.
            AddFolderBTCustomProperties();
            DisablePropertyDialogs(m_WebDAVFolderBusinessType);
            ModifyFolderBTypeProperties();
            return m_WebDAVFolderBusinessType;
        }

        internal BusinessType AddFileBusinessType(string pUri)
        {
            m_fileUri = pUri;
            m_WebDAVFileBusinessType = m_app.BusinessTypeRegistry.RegisterBusinessType(pUri, Commons.GetResourceString("fileExplorerCaption"));
            AddFileBTCustomProperties();
            DisablePropertyDialogs(m_WebDAVFileBusinessType);
            ModifyFileBTypeProperties();
            return m_WebDAVFileBusinessType;
        }

        private void DisablePropertyDialogs(BusinessType pBusinessType)
        {
            // The two handlers are attached to the type's data container definition, not to any
            // single topic.
            CustomPropertiesDefinition dccp = pBusinessType.DataContainerDefinition.CustomPropertiesDefinition;
            dccp.CanShowBasicOrAllProperties += new ICustomPropertiesDefinitionEvents_CanShowBasicOrAllPropertiesEventHandler(CustomPropertiesDefinition_CanShowBasicOrAllProperties);
            dccp.CanDefineProperties += new ICustomPropertiesDefinitionEvents_CanDefinePropertiesEventHandler(CustomPropertiesDefinition_CanDefineProperties);
        }

        public void Dispose()
        {
            if (m_folderUri != null)
                m_app.BusinessTypeRegistry.UnRegisterBusinessType(m_folderUri);
            if (m_fileUri != null)
                m_app.BusinessTypeRegistry.UnRegisterBusinessType(m_fileUri);
            // Released only after both URIs are unregistered, and then nulled.
            Utility.Release(m_WebDAVFolderBusinessType);
            Utility.Release(m_WebDAVFileBusinessType);
            m_WebDAVFolderBusinessType = null;
            m_WebDAVFileBusinessType = null;
            m_folderUri = m_fileUri = null;
        }
    }
}
