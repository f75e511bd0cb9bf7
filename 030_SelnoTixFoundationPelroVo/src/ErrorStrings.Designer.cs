namespace SelnoTix.Foundation.PelroVo {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class ErrorStrings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal ErrorStrings() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SelnoTix.Foundation.PelroVo.ErrorStrings", typeof(ErrorStrings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string ERR_EXCEPTION_THROW_FROM_MAPPED_PROPERTY {
            get {
                return ResourceManager.GetString("ERR_EXCEPTION_THROW_FROM_MAPPED_PROPERTY", resourceCulture);
            }
        }
        
        internal static string ERR_TOO_MANY_MAPPED_FIELS_FOR_APPEND {
            get {
                return ResourceManager.GetString("ERR_TOO_MANY_MAPPED_FIELS_FOR_APPEND", resourceCulture);
            }
        }
        
        internal static string ERROR_CSC_HEADER_MISSING {
            get {
                return ResourceManager.GetString("ERROR_CSC_HEADER_MISSING", resourceCulture);
            }
        }
        
        internal static string ERROR_CSV_COLUMN_INCONSISTENT {
            get {
                return ResourceManager.GetString("ERROR_CSV_COLUMN_INCONSISTENT", resourceCulture);
            }
        }
        
        internal static string ERROR_CSV_FIELD_MISSING {
            get {
                return ResourceManager.GetString("ERROR_CSV_FIELD_MISSING", resourceCulture);
            }
        }
        
        internal static string ERROR_CSV_FILE_MISSING {
            get {
                return ResourceManager.GetString("ERROR_CSV_FILE_MISSING", resourceCulture);
            }
        }
        
        internal static string ERROR_CSV_HEADER_MISSING {
            get {
                return ResourceManager.GetString("ERROR_CSV_HEADER_MISSING", resourceCulture);
            }
        }
        
        internal static string ERROR_IO_EXCEPTION_occurred_DURING_READ {
            get {
                return ResourceManager.GetString("ERROR_IO_EXCEPTION_occurred_DURING_READ", resourceCulture);
            }
        }
        
        internal static string ERROR_IO_EXCEPTION_occurred_DURING_WRITE {
            get {
                return ResourceManager.GetString("ERROR_IO_EXCEPTION_occurred_DURING_WRITE", resourceCulture);
            }
        }
        
        internal static string ERROR_MISSING_CONSTRUCTOR {
            get {
                return ResourceManager.GetString("ERROR_MISSING_CONSTRUCTOR", resourceCulture);
            }
        }
        
        internal static string ERROR_TEMPLATE_FILE_MISSING {
            get {
                return ResourceManager.GetString("ERROR_TEMPLATE_FILE_MISSING", resourceCulture);
            }
        }
    }
}
