// Host example: loads an add-on assembly, creates its AddOnInterface.IAddOn, calls sendData with the main
// parameters and item lines and prints the result.
// mono AddOnHost.exe <add-on .dll> "<main parameters>" "<item line>"...   ("|" separates the Key=Value pairs of a line)
using System;
using System.Linq;
using System.Reflection;

static class AddOnHost
{
    static int Main(string[] args)
    {
        Assembly asm = Assembly.LoadFrom(args[0]);
        var addOn = (AddOnInterface.IAddOn)Activator.CreateInstance(asm.GetTypes().First(t => typeof(AddOnInterface.IAddOn).IsAssignableFrom(t) && !t.IsInterface));
        string msg = null;
        bool ok = addOn.sendData(args[1].Replace("|", "\r\n"), args.Skip(2).Select(a => a.Replace("|", "\r\n")).ToList(), ref msg);
        Console.WriteLine((ok ? "OK: " : "FAILED: ") + msg);
        return ok ? 0 : 1;
    }
}
