namespace RFInstallManager.Properties
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal class Resources
    {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("RFInstallManager.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static byte[] _2018AddIns
        {
            get
            {
                object obj = ResourceManager.GetObject("_2018AddIns", resourceCulture);
                return ((byte[])(obj));
            }
        }

        internal static byte[] _2018Bridge
        {
            get
            {
                object obj = ResourceManager.GetObject("_2018Bridge", resourceCulture);
                return ((byte[])(obj));
            }
        }

        internal static byte[] _2018FormGraph
        {
            get
            {
                object obj = ResourceManager.GetObject("_2018FormGraph", resourceCulture);
                return ((byte[])(obj));
            }
        }

        internal static byte[] _2018ParameterXfmr
        {
            get
            {
                object obj = ResourceManager.GetObject("_2018ParameterXfmr", resourceCulture);
                return ((byte[])(obj));
            }
        }

        internal static byte[] _2018Ribbon
        {
            get
            {
                object obj = ResourceManager.GetObject("_2018Ribbon", resourceCulture);
                return ((byte[])(obj));
            }
        }

        internal static string appstore_combined_min
        {
            get
            {
                return ResourceManager.GetString("appstore_combined_min", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap mqdefault
        {
            get
            {
                object obj = ResourceManager.GetObject("mqdefault", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap mqdefault_1_
        {
            get
            {
                object obj = ResourceManager.GetObject("mqdefault_1_", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap mqdefault_2_
        {
            get
            {
                object obj = ResourceManager.GetObject("mqdefault_2_", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap resized_5a683c65_cade_40b7_b128_a94a48d22d7d_
        {
            get
            {
                object obj = ResourceManager.GetObject("resized_5a683c65_cade_40b7_b128_a94a48d22d7d_", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static byte[] RFTico
        {
            get
            {
                object obj = ResourceManager.GetObject("RFTico", resourceCulture);
                return ((byte[])(obj));
            }
        }

        internal static string RFTools
        {
            get
            {
                return ResourceManager.GetString("RFTools", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap ZenvaRexLogo_256
        {
            get
            {
                object obj = ResourceManager.GetObject("ZenvaRexLogo_256", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static byte[] ZenvarexToolsForRevit2018
        {
            get
            {
                object obj = ResourceManager.GetObject("ZenvarexToolsForRevit2018", resourceCulture);
                return ((byte[])(obj));
            }
        }

        internal static string ZenvarexToolsForRevit2018Help
        {
            get
            {
                return ResourceManager.GetString("ZenvarexToolsForRevit2018Help", resourceCulture);
            }
        }

        internal static byte[] ZenvarexToolsForRevitUserGuide
        {
            get
            {
                object obj = ResourceManager.GetObject("ZenvarexToolsForRevitUserGuide", resourceCulture);
                return ((byte[])(obj));
            }
        }
    }
}
