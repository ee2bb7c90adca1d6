// Stand-in for the SolidWorks executable (the host example): starts the SolidWorks stand-in, loads
// the BXF importer add-in through its ISwAddin start, does what the command line asks (File>Open of
// a file, or a menu item by its caption), prints the documents it then holds and where they were
// saved, closes what the add-in left open and exits.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swpublished;

namespace SldWorksHost
{
    internal static class Program
    {
        private const string AddinAssembly = "Evvovo.Cape.SolidWorks.Bxf20.Importer";

        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length != 2 || (args[0] != "open" && args[0] != "menu"))
            {
                Console.Error.WriteLine("usage: SldWorksHost.exe open <file> | menu <caption>");
                return 2;
            }
            var app = new SldWorksClass { Visible = true };
            var addins = Assembly.Load(AddinAssembly).GetTypes()
                .Where(t => typeof(ISwAddin).IsAssignableFrom(t) && !t.IsAbstract)
                .Select(t => (ISwAddin)Activator.CreateInstance(t)).ToList();
            for (int cookie = 0; cookie < addins.Count; cookie++)
                addins[cookie].ConnectToSW(app, cookie + 1);

            int result = 0;
            if (args[0] == "open")
                app.FileOpen(Path.GetFullPath(args[1]));
            else if (!app.RunMenuItem(args[1]))
            {
                Console.Error.WriteLine("There is no menu item '{0}'.", args[1]);
                result = 1;
            }

            for (var document = (ModelDoc2)app.GetFirstDocument(); document != null; document = (ModelDoc2)document.GetNext())
                Console.WriteLine("{0}\t{1}", document.GetTitle(), document.GetPathName());

            foreach (var addin in addins)
                addin.DisconnectFromSW();
            foreach (var form in Application.OpenForms.Cast<Form>().Where(f => f.InvokeRequired).ToList())
                form.Invoke((Action)form.Close);
            app.ExitApp();
            return result;
        }
    }
}
