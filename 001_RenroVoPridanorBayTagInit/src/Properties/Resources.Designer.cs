namespace RenroVo.Pridanor.TagVerify.Properties
{
    using System.Drawing;
    using System.Resources;

    /// <summary>
    /// The images of Resources.resx, looked up by name.
    /// </summary>
    internal class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new ResourceManager("RenroVo.Pridanor.TagVerify.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static Bitmap error => (Bitmap)ResourceManager.GetObject("error");
        internal static Bitmap navigate_up => (Bitmap)ResourceManager.GetObject("navigate_up");
        internal static Bitmap _CURRENT___RenleTro_Logo => (Bitmap)ResourceManager.GetObject("_CURRENT___RenleTro_Logo");
    }
}
