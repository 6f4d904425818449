using System;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;
using System.IO;
using System.Drawing;
using System.Reflection;

namespace Elnerex.WebDAVFileExplorer
{
    partial class FileExplorerBusinessType : IDisposable
    {
        #region Private Variables
        /// <summary>
        /// Holds the application and the folder and file business types, and defines their
        /// read-only custom properties, icons and variations.
        /// </summary>
        private Elnerex.MindManager.Interop.Application m_app;
        private BusinessType m_WebDAVFolderBusinessType;
        private BusinessType m_WebDAVFileBusinessType;
        private string m_installationfolder;
        #endregion

        /// <summary>
        /// Default Constructor
        /// </summary>
        internal FileExplorerBusinessType(Elnerex.MindManager.Interop.Application app)
        {
            m_app = app;
            // Icon paths are built from the folder of this assembly, so the sys folder must sit
            // beside the add-in DLL.
            m_installationfolder = System.IO.Directory.GetParent(Assembly.GetExecutingAssembly().Location).FullName;
        }

        /// <summary>
        /// Disables all dialogs associated with the custom properties.
        /// </summary>
        /// <param name="pCanShowBasicOrAllProperties"></param>
        private void CustomPropertiesDefinition_CanShowBasicOrAllProperties(out bool pCanShowBasicOrAllProperties)
        {
            // Returning false keeps the property dialogs hidden, so users cannot change the fixed
            // property set.
            pCanShowBasicOrAllProperties = false;
        }

        /// <summary>
        /// Definition of the custom properties needed for a folder type of file explorer Business type
        /// </summary>
        private void AddFolderBTCustomProperties()
        {
            // The data container type is set before the definition is read, so the definition
            // belongs to the custom-properties container.
            m_WebDAVFolderBusinessType.DataContainerType = MmDataContainerType.mmDataContainerTypeCustomProperties;
            CustomPropertiesDefinition dccp = m_WebDAVFolderBusinessType.DataContainerDefinition.CustomPropertiesDefinition;

            // The internal names "foldername", "datecreated", "datemodified" and "url" are the
            // keys used for reads elsewhere. VerifyFileExplorerAttributes depends on "url".
            CustomPropertyDefinition customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("foldername", Commons.GetResourceString("cpFileFolderName"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;

            customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("datecreated", Commons.GetResourceString("cpDateCreated"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;

            customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("datemodified", Commons.GetResourceString("cpDateModified"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;

            // Read-only stops users from editing the URL, which VerifyFileExplorerAttributes
            // compares against the topic's hyperlink.
            customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("url", Commons.GetResourceString("cpURL"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;
        }

        /// <summary>
        /// Modification of the Business Type Icon Path and Disable UI Mask, Variations that are needed.
        /// </summary>
        private void ModifyFolderBTypeProperties()
        {
            //Icon path for folder business topic
            m_WebDAVFolderBusinessType.IconPath = m_installationfolder + @"\sys\folder_local.png";

            //Disable mask for File Explorer UI 
            m_WebDAVFolderBusinessType.DisableUiMask = 259;

            // Addition of variation for other colored arrows that is based on Topic attributes(fetchtype)
            m_WebDAVFolderBusinessType.Variations.AddVariation(Commons.FEBTFoldervariation_URI, m_installationfolder + @"\sys\folder_remote.png");
        }

        /// <summary>
        /// Disables all dialogs associated with the custom properties.
        /// </summary>
        /// <param name="pCanDefineProperties"></param>
        private void CustomPropertiesDefinition_CanDefineProperties(out bool pCanDefineProperties)
        {
            pCanDefineProperties = false;
        }

        /// <summary>
        /// Definition of the custom properties needed for a file type of file explorer Business type
        /// </summary>
        private void AddFileBTCustomProperties()
        {
            m_WebDAVFileBusinessType.DataContainerType = MmDataContainerType.mmDataContainerTypeCustomProperties;
            CustomPropertiesDefinition dccp = m_WebDAVFileBusinessType.DataContainerDefinition.CustomPropertiesDefinition;

            // The file type uses "filename" where the folder type uses "foldername", but both
            // share one display label. It also adds a "size" property.
            CustomPropertyDefinition customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("filename", Commons.GetResourceString("cpFileFolderName"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;

            customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("datecreated", Commons.GetResourceString("cpDateCreated"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;

            customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("datemodified", Commons.GetResourceString("cpDateModified"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;

            customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("url", Commons.GetResourceString("cpURL"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;

            customProperty = dccp.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition("size", Commons.GetResourceString("cpSize"));
            customProperty.Basic = true;
            customProperty.ReadOnly = true;
        }

        /// <summary>
        /// Modification of the Business Type Icon Path and Disable UI Mask, Variations that are needed for file.
        /// </summary>
        private void ModifyFileBTypeProperties()
        {
            //Icon path for file business topic
            m_WebDAVFileBusinessType.IconPath = m_installationfolder + @"\sys\file_local.png";

            //Disable mask for File Explorer UI 
            m_WebDAVFileBusinessType.DisableUiMask = 259;

            // Addition of variation for other colored arrows that is based on Topic attributes(fetchtype)
            m_WebDAVFileBusinessType.Variations.AddVariation(Commons.FEBTFilervariation_URI, m_installationfolder + @"\sys\file_remote.png");
        }
    }
}
