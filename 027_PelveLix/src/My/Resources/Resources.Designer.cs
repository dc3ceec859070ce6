// The strongly typed access to My/Resources/Resources.resx (the e-mail button's glyph, IPML), in the
// namespace the viewer names: PelveLix.My.Resources.Resources.
namespace PelveLix.My.Resources
{
    [global::System.Diagnostics.DebuggerNonUserCode()]
    [global::System.Runtime.CompilerServices.CompilerGenerated()]
    internal static class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("PelveLix.My.Resources.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture { get; set; }

        internal static global::System.Drawing.Bitmap IPML
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("IPML", Culture); }
        }
    }
}
