using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Framework;

namespace gINTArcGISToolbar
{
    [ComVisible(true)]
    [ProgId("gINTArcGISToolbar.BoreholeDetailsByTableCommand")]
    [Guid("C02C79D5-8422-40c6-A589-91655F10B4C7")]
    public class BoreholeDetailsByTableCommand : SelectionContextBaseCommand
    {
        [ComRegisterFunction()]
        [ComVisible(false)]
        private static void RegisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType);
        }

        [ComUnregisterFunction()]
        [ComVisible(false)]
        private static void UnregisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType);
        }

        #region ArcGIS Component Category Registrar generated code

        /// <summary>
        /// Required method for ArcGIS Component Category registration -
        /// Do not modify the contents of this method with the code editor.
        /// </summary>
        private static void ArcGISCategoryRegistration(Type registerType)
        {
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            ControlsCommands.Register(regKey);
        }
        /// <summary>
        /// Required method for ArcGIS Component Category unregistration -
        /// Do not modify the contents of this method with the code editor.
        /// </summary>
        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            ControlsCommands.Unregister(regKey);
        }

        #endregion

        public BoreholeDetailsByTableCommand()
        {
            m_caption = "Borehole Details by Table";
            m_message = "Borehole Details by Table";
            m_toolTip = "Borehole Details by Table";
            m_name = m_category + "_" + m_caption;
        }

        public override void OnCreate(object hook)
        {
            base.OnCreate(hook);
        }

        public override void OnClick()
        {
            base.OnClick();
            gINT.Instance().BoreholeDetailsAnyTable();
        }

        public override string Caption
        {
            get
            {
                string bhole = ArcGISUtilities.GetCurrentBorehole();
                if (bhole == "")
                    return base.Caption;

                return "Borehole Details by Table (" + bhole + ")";
            }
        }

    }
}
