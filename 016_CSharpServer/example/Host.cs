// The host's part, as the till's front end did it: creates the class, keeps a Windows Forms message loop
// for the table plan's window, calls the method named on the command line with its arguments and prints
// what comes back. While standard input is redirected or a window is open, each line of it is one more
// call ("Method arg ...", "" for an empty text); end of input ends the host.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using CSharpServer;

static class Host
{
  static readonly IManagedInterface server = new InterfaceImplementation();

  static void Call(string[] call)
  {
    MethodInfo m = typeof(IManagedInterface).GetMethod(call[0]);
    try
    {
      object[] args = m.GetParameters().Select((p, i) => Convert.ChangeType(call[i + 1], p.ParameterType, CultureInfo.InvariantCulture)).ToArray();
      object result = m.Invoke(server, args);
      if (m.ReturnType != typeof(void)) Console.WriteLine(m.Name + ": " + result);
    }
    catch (TargetInvocationException e)
    {
      Console.WriteLine(m.Name + ": " + e.InnerException.GetType().Name + ": " + e.InnerException.Message);
    }
  }

  [STAThread]
  static void Main(string[] args)
  {
    SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
    SynchronizationContext ui = SynchronizationContext.Current;
    Call(args);
    if (!Console.IsInputRedirected && Application.OpenForms.Count == 0) return;
    new Thread(() =>
    {
      StreamReader input = new StreamReader(Console.OpenStandardInput(), Encoding.UTF8);
      for (string line; (line = input.ReadLine()) != null; )
        if (line.Trim() != "")
          ui.Send(_ => Call(Regex.Matches(line, "\"([^\"]*)\"|\\S+").Cast<Match>().Select(x => x.Groups[1].Success ? x.Groups[1].Value : x.Value).ToArray()), null);
      ui.Post(_ => Application.ExitThread(), null);
    }) { IsBackground = true }.Start();
    Application.Run();
  }
}
