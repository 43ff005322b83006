// Stand-in for the registration with COM that the installer hands to ComRegister.exe:
//   ComRegister.exe /register|/unregister "<assembly full name>"
// There is no COM here, so it loads the named assembly and runs the ComRegisterFunction or
// ComUnregisterFunction methods of its classes, as registering the assembly with COM does.
// Exit code 0, or -1 on failure.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

static class ComRegister
{
    static int Main(string[] args)
    {
        try
        {
            // Registering runs the class's type initializer, which reads the Windows system folder.
            WindowsShell.Apply();
            Type function = args[0] == "/register" ? typeof(ComRegisterFunctionAttribute)
                : args[0] == "/unregister" ? typeof(ComUnregisterFunctionAttribute)
                : throw new ArgumentException("unknown option " + args[0]);
            foreach (Type type in Assembly.Load(args[1]).GetExportedTypes().Where(t => t.IsClass))
                foreach (MethodInfo method in type.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic).Where(m => m.IsDefined(function)))
                    method.Invoke(null, new object[] { "HKEY_CLASSES_ROOT\\CLSID\\{" + type.GUID + "}" });
            return 0;
        }
        catch (Exception ex)
        {
            Console.Error.WriteLine(ex);
            return -1;
        }
    }
}
