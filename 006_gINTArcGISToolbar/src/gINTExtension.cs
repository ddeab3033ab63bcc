namespace gINTArcGISToolbar
{
	using System;
	using System.Runtime.InteropServices;
	using System.Resources;

	using ESRI.ArcGIS.Framework;
	using ESRI.ArcGIS.ArcMapUI;
	using ESRI.ArcGIS.ADF.CATIDs;

	using ESRI.ArcGIS.SystemUI;
	using ESRI.ArcGIS.Carto;
	using ESRI.ArcGIS.esriSystem;
	using ESRI.ArcGIS.Display;

	/// <summary>
	/// Summary description for gINTExtension.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("5B5B5487-B1B0-4be0-AB45-7F07B6257CD6")]
	[ProgId("gINTArcGISToolbar.gINTExtension")]
	public partial class gINTExtension : IExtension, IExtensionConfig, IPersistVariant
	{
		#region COM Registration Function(s)
		[ComRegisterFunction()]
		[ComVisible(false)]
		static void RegisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			MxExtension.Register(regKey);

		}

		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			MxExtension.Unregister(regKey);

		}
		#endregion

		private const string _extName = "gINT for ArcGIS";
		private IApplication _application;

		private IApplicationStatus _appStatus;

		private IDocumentEvents_Event _docEvents;
		private IActiveViewEvents_Event _viewEvents;

		private esriExtensionState _extensionState = esriExtensionState.esriESEnabled;

		public gINTExtension()
		{
			
			
		}

		#region IExtension Implementation

		
		public string Name
		{
			get {return _extName;}
		}

		/// <summary>
		/// We use this to cleanup any references, otherwise ArcMap won't close properly.
		/// </summary>
		public void Shutdown()
		{
			_application = null;
			_docEvents = null;
			_viewEvents = null;
		}

		public void Startup(ref object initializationData)
		{
			_application = initializationData as IApplication;
            // 2007-02-19, INT073: fix bug INT025
            _appStatus = _application as IApplicationStatus;

			gINT.SetParentWindowLong(_application.hWnd);

			SetupEvents();
		}

		#region Setup the map events and activeview events
        private void OnOpenDocument()
        {

            gINT.MxDocument = _application.Document as IMxDocument;

			 
            
        }

		private void OnNewDocument()
		{
			gINT.MxDocument = _application.Document as IMxDocument;
        }

		private void OnActiveViewChanged()
		{
			SetupViewEvents();
		}
		#endregion
		#endregion

		#region IExtensionConfig Implementation
		public string Description
		{
			get {return _extName;}
		}

		public string ProductName
		{
			get {return _extName;}
		}
		
		/// <summary>
		/// Called when the extension is disabled or enabled to take the appropriate action for the state
		/// change.
		/// </summary>
		public esriExtensionState State 
		{
			get { return _extensionState; }
			set 
			{

				if (value ==  _extensionState) return;
				else {
					_extensionState = value;
				}
			}
		}
		#endregion


		#region IPersistVariant Implementation
		public UID ID
		{
			get
			{
				IUID uid = new UIDClass();

				uid.Value = this.GetType().GUID.ToString("B");

				return (UID)uid;
			}
		}

		public void Load(IVariantStream Stream)
		{
			gINT.ModelType = (string)Stream.Read();
			gINT.GPJList = (string)Stream.Read();
			gINT.CoordTable = (string)Stream.Read();
			gINT.EastField = (string)Stream.Read();
			gINT.NorthField = (string)Stream.Read();

            //Enteprise Geodatabase
            //get these vars
            //Try for backwards compatiblity
            try
            {
                gINT.isEnterpriseDatabase = (bool)Stream.Read();
                gINT.sEntServer = (string)Stream.Read();
                gINT.sEntDatabase = (string)Stream.Read();
                gINT.sEntAuthenticationType = (string)Stream.Read();
                gINT.sEntUserName = (string)Stream.Read();
                // 2007-02-19, INT073: decrypt the password after reading it fromt the Stream
                gINT.sEntPassword = gINT.DecryptString((string)Stream.Read());
                gINT.sEntProviderType = (string)Stream.Read();
                // 2007-02-19, INT073: decrypt the connection string after reading it fromt the Stream
                gINT.sEntConnStr = gINT.DecryptString((string)Stream.Read());
                // 2007-02-19, INT073: decrypt the OLEDB connection string after reading it fromt the Stream
                gINT.sOLEDBConnStr = gINT.DecryptString((string)Stream.Read());
            }
            catch
            {

            }

            ArcGISUtilities.RefreshGintGeoFeatureLayer();
            ArcGISUtilities.EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);
		}

		public void Save(IVariantStream Stream)
		{
			Stream.Write(gINT.ModelType);
			Stream.Write(gINT.GPJList);
			Stream.Write(gINT.CoordTable);
			Stream.Write(gINT.EastField);
			Stream.Write(gINT.NorthField);

            //Enterprise Geodatabase
            //save the variables to Save
            Stream.Write((bool)gINT.isEnterpriseDatabase);
            Stream.Write(gINT.sEntServer);
            Stream.Write(gINT.sEntDatabase);
            Stream.Write(gINT.sEntAuthenticationType);
            Stream.Write(gINT.sEntUserName);
            // 2007-02-19, INT073: encrypt the password before writing it to disk
            Stream.Write(gINT.EncryptString(gINT.sEntPassword));
            Stream.Write(gINT.sEntProviderType);
            // 2007-02-19, INT073: encrypt the connection string before writing it to disk
            Stream.Write(gINT.EncryptString(gINT.sEntConnStr));
            // 2007-02-19, INT073: encrypt the OLEDB connection string before writing it to disk
            Stream.Write(gINT.EncryptString(gINT.sOLEDBConnStr));
		}
		#endregion

		#region OnAfterDraw Handler
		private void OnAfterDrawHandler(IDisplay display, esriViewDrawPhase phase)
		{
			const esriViewDrawPhase desired = esriViewDrawPhase.esriViewGeography;

			if (phase == desired)
			{
				if (!ArcGISUtilities.RendererDraw)
				{
					ArcGISUtilities.EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);
				}
			}
		}
		#endregion

	}
}
