namespace DortaTra.Core {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Images {
        
        private static System.Resources.ResourceManager resourceMan;
        
        private static System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Images() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    System.Resources.ResourceManager temp = new System.Resources.ResourceManager("DortaTra.Core.Images", typeof(Images).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupAlarm_16x16 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupAlarm_16x16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupAlarm_32x32 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupAlarm_32x32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupDisabled_16x16 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupDisabled_16x16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupDisabled_32x32 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupDisabled_32x32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupFault_16x16 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupFault_16x16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupFault_32x32 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupFault_32x32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupNormal_16x16 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupNormal_16x16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupNormal_32x32 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupNormal_32x32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupWarning_16x16 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupWarning_16x16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap AlarmGroupWarning_32x32 {
            get {
                object obj = ResourceManager.GetObject("AlarmGroupWarning_32x32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentICPDas7017_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentICPDas7017_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentICPDas7045_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentICPDas7045_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorAmcManifoldController_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorAmcManifoldController_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorApexR5_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorApexR5_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorApexRXP_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorApexRXP_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorApexRXP_48x481 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorApexRXP_48x481", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorApexZ3_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorApexZ3_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorHandheld3013_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorHandheld3013_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorHandheld3016_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorHandheld3016_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorManifoldController_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorManifoldController_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorMiniManifold_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorMiniManifold_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorMiniMultiplexer_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorMiniMultiplexer_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorNanoCount50_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorNanoCount50_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorNanoCount50Plus_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorNanoCount50Plus_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorPeak_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorPeak_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRAC_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRAC_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote1100LD_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote1100LD_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote1104_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote1104_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote3014_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote3014_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote3014I_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote3014I_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote3014P_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote3014P_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote5104P_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote5104P_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote5104PN_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote5104PN_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemote5104V_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemote5104V_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorRemoteLpc_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorRemoteLpc_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorSolair1100_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorSolair1100_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorSolair3100_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorSolair3100_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorSolair3200_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorSolair3200_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorToc_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorToc_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap InstrumentLorledorVertex_48x48 {
            get {
                object obj = ResourceManager.GetObject("InstrumentLorledorVertex_48x48", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        public static System.Drawing.Bitmap RealTimeStatusInstrumentOther {
            get {
                object obj = ResourceManager.GetObject("RealTimeStatusInstrumentOther", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
    }
}
