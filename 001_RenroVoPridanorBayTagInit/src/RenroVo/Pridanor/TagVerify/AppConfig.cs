using NorthernApex.Utility;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Westwind.Utilities.Configuration;

namespace RenroVo.Pridanor.TagVerify
{
    /// <summary>
    /// Settings are held per machine in a JSON file named after the machine, inside the application
    /// folder.
    /// </summary>
    public class AppConfig : AppConfiguration
    {
        internal const string AutoCreateConfigurationAppNameInAppData = "RenroVo.Pridanor.TagVerify";
        
        #region Private fields

        private bool theVerboseLoggingEnabled;
        private Point theLocation;
        private FormWindowState theWindowState;
        private string theInstalledResourceCode;
        private string theInstalledResourceCode2;
        private string theInstalledResourceCode3;
        private string theRFIDSerialNumber;
        private double theTxPower;
        private double theRFIDWriteTimeout;
        private double theWriteSuccessScreenClear;
        private string theCoreIPAdrs;
        private int theCorePort;
        private string theCoreEndpoint;
        private string theCoreRemoteUri;
        private string theWarehouse;
        private byte theAntConfig;
        private TimeSpan theInactivityTimeout;
        #endregion
        #region Default constants
        /// <summary>
        /// Location and window-state defaults are public so other code can reset the form to them.
        /// </summary>
        public static readonly Point thedLocation = new Point(0, 0);
        public static readonly FormWindowState thedWindowState = FormWindowState.Normal;
        private const bool thedVerboseLoggingEnabled = false;
        /// <summary>
        /// This is read-only but not const, so it is set in the constructor, which runs before
        /// SetDefaults reads it.
        /// </summary>
        private readonly TimeSpan thedInactivityTimeout;

        private const string thedInstalledResourceCode = "VszE3PyWU0sG/AwIowG+JPE7SRSE1dmElTzA26m7uJo=";
        private const string thedInstalledResourceCode2 = "IuRt0b0Wzqjnj3dIbqMTrD+K8PVMfD9WvHN7IAE8ktQ=";
        private const string thedInstalledResourceCode3 = "8nGhIr9CMMfCF7TLimb4tDJbnBghYn3KFpJP/zLWqnE=";
        private const string thedRFIDSerialNumber = "";
        /// <summary>
        /// Transmit power default, in dBm, matching the TxPower_dBm property.
        /// </summary>
        private const double thedTxPower = 21;
        /// <summary>
        /// Write timeout default, in seconds, matching RFIDWriteTimeout_Seconds.
        /// </summary>
        private const double thedRFIDWriteTimeout = 5;
        private const double thedWriteSuccessScreenClear = 3.5;
        private const string thedCoreEndpoint = "netTcp_Core";
        private const string thedCoreRemoteUri = "net.tcp://core-server.example:20051/RenroVo/Core";
        /// <summary>
        /// Warehouse IDs here are three-digit strings; keep leading zeros by storing the value as
        /// text.
        /// </summary>
        private const string thedWarehouse = "001";
        private const byte thedAntConfig = 0x00;

        #endregion
        #region IConfiguration settings

        public bool VerboseLoggingEnabled
        {
            get { return theVerboseLoggingEnabled; }
            set { theVerboseLoggingEnabled = value; }
        }

        public Point Location
        {
            get { return theLocation; }
            set { theLocation = value; }
        }

        /// <summary>
        /// The FormWindowState enum indicates the size of the window to apply for the main form
        /// </summary>
        public FormWindowState WindowState
        {
            get { return theWindowState; }
            set { theWindowState = value; }
        }

        /// <summary>This setting stores the 5-character installed packaging configuration number used to identify
        /// the product package contents.
        /// </summary>
        public string InstalledResourceCode
        {
            get { return theInstalledResourceCode; }
            set { theInstalledResourceCode = value; }
        }

        public string InstalledResourceCode2
        {
            get { return theInstalledResourceCode2; }
            set { theInstalledResourceCode2 = value; }
        }

        public string InstalledResourceCode3
        {
            get { return theInstalledResourceCode3; }
            set { theInstalledResourceCode3 = value; }
        }

        /// <summary>This setting stores the serial number of the connected RFID reader.  This string 
        /// provides an identification of the reader to help adjust the calibration values to be
        /// optimal for the connected equipment.
        /// </summary>
        public string RFIDSerialNumber
        {
            get { return theRFIDSerialNumber; }
            set { theRFIDSerialNumber = value; }
        }
        /// <summary>This setting specifies the configured transmit power for our RFID reader.
        /// </summary>
        public double TxPower_dBm
        {
            get => theTxPower;
            set => theTxPower = value;
        }

        /// <summary>The amount of time that this system will continue to seek out one or more RFID tags when
        /// attempting to perform a write operation on any tag.
        /// </summary>
        public double RFIDWriteTimeout_Seconds
        {
            get => theRFIDWriteTimeout;
            set => theRFIDWriteTimeout = value;
        }

        /// <summary>Keeps track of the amount of time to delay in the SUCCSSS! screen before clearing the
        /// current success information to make room for the next tag.
        /// </summary>
        public double WriteSuccessScreenClear_Seconds
        {
            get => theWriteSuccessScreenClear;
            set => theWriteSuccessScreenClear = value;
        }

        public string CoreIPAdrs
        {
            get => theCoreIPAdrs;
            set => theCoreIPAdrs = value;
        }

        public int CorePort
        {
            get => theCorePort;
            set => theCorePort = value;
        }

        /// <summary>The name of the RenroVo Core endpoint that this hardware app will use for
        /// web services connectivity.
        /// </summary>
        public string CoreEndpointName
        {
            get => theCoreEndpoint;
            set => theCoreEndpoint = value;
        }

        /// <summary>The URI to establish a connection with RenroVo Core.
        /// </summary>
        public string CoreRemoteUri
        {
            get => theCoreRemoteUri;
            set => theCoreRemoteUri = value;
        }

        /// <summary>This setting stores the Pridanor warehouse ID to use when processing RFID tags.  Note
        /// that whereas some GT implementations use an 8-letter string for the warehouse ID, in this case
        /// the warehouse IDs we use are three-digit numbers, e.g. "001" or whatever.
        /// </summary>
        public string BayTag_Warehouse
        {
            get => theWarehouse;
            set => theWarehouse = value;
        }

        /// <summary>This setting stores a single byte that specifies the BayTag antenna configuration
        /// that this writer can be expected to decode and re-encode.
        /// </summary>
        public byte BayTag_AntConfig
        {
            get => theAntConfig;
            set => theAntConfig = value;
        }

        /// <summary>This setting specifies the amount of time the system can spend waiting for some kind of interaction.
        /// </summary>
        public TimeSpan InactivityTimeout
        {
            get => theInactivityTimeout;
            set => theInactivityTimeout = value;
        }

        /// <summary>
        /// Defaults apply only while a new configuration file is being created; an existing file's
        /// values are never overwritten here.
        /// </summary>
        public void SetDefaults()
        {
            // CorePort and CoreIPAdrs have no default, so a new file starts with 0 and null for
            // them.
            if (File.Exists(ConfigurationFile))
                return;
            VerboseLoggingEnabled = thedVerboseLoggingEnabled;
            Location = thedLocation;
            WindowState = thedWindowState;
            InstalledResourceCode = thedInstalledResourceCode;
            InstalledResourceCode2 = thedInstalledResourceCode2;
            InstalledResourceCode3 = thedInstalledResourceCode3;
            RFIDSerialNumber = thedRFIDSerialNumber;
            TxPower_dBm = thedTxPower;
            CoreEndpointName = thedCoreEndpoint;
            CoreRemoteUri = thedCoreRemoteUri;
            BayTag_Warehouse = thedWarehouse;
            BayTag_AntConfig = thedAntConfig;
            RFIDWriteTimeout_Seconds = thedRFIDWriteTimeout;
            WriteSuccessScreenClear_Seconds = thedWriteSuccessScreenClear;
            // Uses the instance field, so SetDefaults must not be called before the constructor
            // assigns it.
            InactivityTimeout = this.thedInactivityTimeout;
        }
        #endregion
        #region Constructor


        public AppConfig ()
        {
            // TimeSpan.Parse reads "00:15" as hours:minutes, so the default is 15 minutes.
            thedInactivityTimeout = TimeSpan.Parse("00:15");
            // SetDefaults runs after the timeout field is assigned; swapping these two lines would
            // store a zero timeout.
            SetDefaults();
        } 
        #endregion

        /// <summary>The machine's JSON settings file.</summary>
        internal static string ConfigurationFile => Path.Combine(App.GetFolderPath(), Environment.MachineName + ".json");

        /// <summary>
        /// Gets the ConfigurationProvider to use on Initialize of the class.
        /// </summary>
        /// <returns></returns>
        protected override IConfigurationProvider OnCreateDefaultProvider(string sectionName, object configData)
        {
            // The folder is created first because the JSON provider writes its file there.
            if (!Directory.Exists(App.GetFolderPath()))
                Directory.CreateDirectory(App.GetFolderPath());
            var provider = new JsonFileConfigurationProvider<AppConfig>()
            {
                ConfigurationSection = sectionName,
                JsonConfigurationFile = ConfigurationFile,
                EncryptionKey = "nfE2$K66!opl-1",
                PropertiesToEncrypt = ""
            };
            return provider;
        }

        /// <summary>
        /// Attribute values are read once and cached in the static fields; a missing attribute is
        /// cached as an empty string, so it is not looked up again.
        /// </summary>
        public static class AssemblyInfo
        {
            private static Assembly SResourceAssembly;
            private static string description;
            private static string title;
            private static string productName;
            private static string companyName;
            private static string trademark;
            private static string copyright;

            public static string AssemblyName
            {
                get { return AssemblyInfo.SResourceAssembly.GetName().Name; }
            }

            public static string CompanyName
            {
                get
                {
                    if (AssemblyInfo.companyName == null)
                    {
                        AssemblyCompanyAttribute attribute = (AssemblyCompanyAttribute)AssemblyInfo.GetAssemblyAttribute(typeof(AssemblyCompanyAttribute));
                        if (attribute != null)
                        {
                            AssemblyInfo.companyName = attribute.Company;
                        }
                        else
                        {
                            AssemblyInfo.companyName = "";
                        }
                    }
                    return AssemblyInfo.companyName;
                }
            }

            public static string Copyright
            {
                get
                {
                    if (AssemblyInfo.copyright == null)
                    {
                        AssemblyCopyrightAttribute attribute = (AssemblyCopyrightAttribute)AssemblyInfo.GetAssemblyAttribute(typeof(AssemblyCopyrightAttribute));
                        if (attribute != null)
                        {
                            AssemblyInfo.copyright = attribute.Copyright;
                        }
                        else
                        {
                            AssemblyInfo.copyright = "";
                        }
                    }
                    return AssemblyInfo.copyright;
                }
            }

            public static string Description
            {
                get
                {
                    if (AssemblyInfo.description == null)
                    {
                        AssemblyDescriptionAttribute attribute = (AssemblyDescriptionAttribute)AssemblyInfo.GetAssemblyAttribute(typeof(AssemblyDescriptionAttribute));
                        if (attribute != null)
                        {
                            AssemblyInfo.description = attribute.Description;
                        }
                        else
                        {
                            AssemblyInfo.description = "";
                        }
                    }
                    return AssemblyInfo.description;
                }
            }

            public static string DirectoryPath
            {
                get { return Path.GetDirectoryName(AssemblyInfo.SResourceAssembly.Location); }
            }

            /// <summary>
            /// Provides a read-only collection of the assemblies known to this application.
            /// </summary>
            public static ReadOnlyCollection<Assembly> LoadedAssemblies
            {
                get
                {
                    Collection<Assembly> collection = new Collection<Assembly>();
                    Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
                    foreach (Assembly item in assemblies)
                    {
                        collection.Add(item);
                    }
                    // A new snapshot of the loaded assemblies is taken on every call and is not
                    // cached.
                    return new ReadOnlyCollection<Assembly>(collection);
                }
            }

            public static string ProductName
            {
                get
                {
                    if (AssemblyInfo.productName == null)
                    {
                        AssemblyProductAttribute attribute = (AssemblyProductAttribute)AssemblyInfo.GetAssemblyAttribute(typeof(AssemblyProductAttribute));
                        if (attribute != null)
                        {
                            AssemblyInfo.productName = attribute.Product;
                        }
                        else
                        {
                            AssemblyInfo.productName = "";
                        }
                    }
                    return AssemblyInfo.productName;
                }
            }

            /// <summary>
            /// Returns the stack trace that led to us being here.
            /// </summary>
            public static String StackTrace => Environment.StackTrace;

            public static string Title
            {
                get
                {
                    if (AssemblyInfo.title == null)
                    {
                        AssemblyTitleAttribute attribute = (AssemblyTitleAttribute)AssemblyInfo.GetAssemblyAttribute(typeof(AssemblyTitleAttribute));
                        if (attribute != null)
                        {
                            AssemblyInfo.title = attribute.Title;
                        }
                        else
                        {
                            AssemblyInfo.title = "";
                        }
                    }
                    return AssemblyInfo.title;
                }
            }

            public static string Trademark
            {
                get
                {
                    if (AssemblyInfo.trademark == null)
                    {
                        AssemblyTrademarkAttribute attribute = (AssemblyTrademarkAttribute)AssemblyInfo.GetAssemblyAttribute(typeof(AssemblyTrademarkAttribute));
                        if (attribute != null)
                        {
                            AssemblyInfo.trademark = attribute.Trademark;
                        }
                        else
                        {
                            AssemblyInfo.trademark = "";
                        }
                    }
                    return AssemblyInfo.trademark;
                }
            }

            public static Version Version
            {
                get { return AssemblyInfo.SResourceAssembly.GetName().Version; }
            }

            /// <summary>
            /// Returns Environment.WorkingSet.
            /// (The working set is the number of bytes the process currently has in memory.
            /// Without this property, you can use the Process property of System.Diagnostics
            /// to do the same thing. However, .NET Code Access Security may not allow access to this
            /// property since it provides information about memory usage, a possible security
            /// risk. For that reason ths property has been provided here.)
            /// </summary>
            public static long WorkingSet => Environment.WorkingSet;

            static AssemblyInfo()
            {
                AssemblyInfo.description = null;
                AssemblyInfo.title = null;
                AssemblyInfo.productName = null;
                AssemblyInfo.companyName = null;
                AssemblyInfo.trademark = null;
                AssemblyInfo.copyright = null;
                // Falls back to the calling assembly when there is no entry assembly, for example
                // when hosted without a managed entry point.
                AssemblyInfo.SResourceAssembly = (Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly());
            }

            private static object GetAssemblyAttribute(Type attributeType)
            {
                // Inherited attributes are included, and only the first match is used.
                object[] customAttributes = AssemblyInfo.SResourceAssembly.GetCustomAttributes(attributeType, true);
                if (customAttributes.Length == 0)
                {
                    return null;
                }
                return customAttributes[0];
            }
        }
    }
}
