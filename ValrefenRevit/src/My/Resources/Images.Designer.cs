namespace Valrefen.Revit.My.Resources {
    using System;
    
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    public static class Images {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("Valrefen.Revit.Images", typeof(Images).Assembly);
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static System.Drawing.Bitmap AboutElumToolsCommand_Large {
            get {
                object obj = ResourceManager.GetObject("AboutElumToolsCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap ApplicationSettingsCommand_Large {
            get {
                object obj = ResourceManager.GetObject("ApplicationSettingsCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap ClearPhotometry {
            get {
                object obj = ResourceManager.GetObject("ClearPhotometry", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap DaylightingAnnualEnabled_Large {
            get {
                object obj = ResourceManager.GetObject("DaylightingAnnualEnabled_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap DaylightingElectricEnabled_Large {
            get {
                object obj = ResourceManager.GetObject("DaylightingElectricEnabled_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap DaylightingEnabled_Large {
            get {
                object obj = ResourceManager.GetObject("DaylightingEnabled_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap DoubleArrowLeft {
            get {
                object obj = ResourceManager.GetObject("DoubleArrowLeft", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap DoubleArrowRight {
            get {
                object obj = ResourceManager.GetObject("DoubleArrowRight", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap ET_Logo {
            get {
                object obj = ResourceManager.GetObject("ET_Logo", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap EditCalcPointsCommand_Large {
            get {
                object obj = ResourceManager.GetObject("EditCalcPointsCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap EmergencyModeCommand_Large {
            get {
                object obj = ResourceManager.GetObject("EmergencyModeCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap GeneralUseModeCommand_Large {
            get {
                object obj = ResourceManager.GetObject("GeneralUseModeCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap HorticultureModeCommand_Large {
            get {
                object obj = ResourceManager.GetObject("HorticultureModeCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap LuminaireGeometry {
            get {
                object obj = ResourceManager.GetObject("LuminaireGeometry", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap LuminousBox {
            get {
                object obj = ResourceManager.GetObject("LuminousBox", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap MaterialMapCommand_Large {
            get {
                object obj = ResourceManager.GetObject("MaterialMapCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap NoSymbolBlack_Small {
            get {
                object obj = ResourceManager.GetObject("NoSymbolBlack_Small", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap OpenPhotometry {
            get {
                object obj = ResourceManager.GetObject("OpenPhotometry", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap OpenPhotometry_Large {
            get {
                object obj = ResourceManager.GetObject("OpenPhotometry_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap PhotometricToolbox {
            get {
                object obj = ResourceManager.GetObject("PhotometricToolbox", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap PhotometricToolbox_small {
            get {
                object obj = ResourceManager.GetObject("PhotometricToolbox_small", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap PhotometricWeb_Small {
            get {
                object obj = ResourceManager.GetObject("PhotometricWeb_Small", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap RenderingManagerCommand_Large {
            get {
                object obj = ResourceManager.GetObject("RenderingManagerCommand_Large", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap ResetCalcPoints_Medium {
            get {
                object obj = ResourceManager.GetObject("ResetCalcPoints_Medium", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap Reset_Small {
            get {
                object obj = ResourceManager.GetObject("Reset_Small", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
    }
}
