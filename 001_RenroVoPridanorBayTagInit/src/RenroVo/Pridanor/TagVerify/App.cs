using System;
using System.IO;

namespace RenroVo.Pridanor.TagVerify
{
    /// <summary>
    /// The program's one configuration, read from (or, on the first start, written to) its JSON file.
    /// </summary>
    public static class App
    {
        public static AppConfig Configuration { get; } = CreateConfiguration();

        /// <summary>The settings folder under the user's application data.</summary>
        public static string GetFolderPath()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), AppConfig.AutoCreateConfigurationAppNameInAppData);
        }

        private static AppConfig CreateConfiguration()
        {
            AppConfig configuration = new AppConfig();
            configuration.Initialize();
            return configuration;
        }
    }
}
