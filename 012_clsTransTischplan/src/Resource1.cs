using System.IO;

namespace clsTransTischplan.Resources
{
    /// <summary>
    /// The four translation tables (Resources/trans*.txt, embedded), one "NNNN=Text" line per key:
    /// trans German, transf French, transi Italian, transs Spanish.
    /// </summary>
    internal static class Resource1
    {
        static string Read(string name)
        {
            using (Stream s = typeof(Resource1).Assembly.GetManifestResourceStream("clsTransTischplan.Resources." + name + ".txt"))
            using (StreamReader r = new StreamReader(s))
                return r.ReadToEnd();
        }

        internal static string trans { get { return Read("trans"); } }
        internal static string transf { get { return Read("transf"); } }
        internal static string transi { get { return Read("transi"); } }
        internal static string transs { get { return Read("transs"); } }
    }
}
