// Stand-in for the setup (the Windows Installer) that hosts the installer class:
//   Setup.exe install | uninstall
// install records the program folder (this folder) in the registry, puts blank preset icons where
// the shell extension looks for them and runs the installer class's commit through Mono's
// installutil; uninstall runs the installer class's Uninstall, which Mono's installutil /u does not
// call, and removes what install put there.
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;

static class Setup
{
    const string ProgramKey = @"SOFTWARE\Talnotra.net\FolderIconChanger";

    static int Main(string[] args)
    {
        string folder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/');
        string installer = Path.Combine(folder, "FolderIconChangerInstaller.dll");
        WindowsShell.Apply();
        string icons = Path.Combine(Path.GetPathRoot(Environment.SystemDirectory), "Icons", "Talnotra.net");
        if (args.Length == 1 && args[0] == "install")
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ProgramKey))
                key.SetValue("BinFolder", folder);
            // Windows itself carries the shell's list of approved extensions.
            Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved").Close();
            foreach (string color in new[] { "Orange", "Red", "Pink", "Purple", "Blue", "Green", "Yellow", "White", "Black" })
                PutIcon(Path.Combine(icons, "WindowsVistaFolder", "UserFolder Mat " + color + " BlueTag.ico"));
            foreach (string color in new[] { "Orange", "Red", "Pink", "Blue", "Lha", "Green", "Yellow", "Clear", "Black" })
                foreach (string state in new[] { "Closed", "Opened" })
                    PutIcon(Path.Combine(icons, "WindowsXpFolder", "standard" + color + " Folder " + state + ".ico"));
            // installutil takes an argument that starts with '/' for an option, so the path is relative.
            Process commit = Process.Start(new ProcessStartInfo(Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), "installutil.exe"), "FolderIconChangerInstaller.dll") { WorkingDirectory = folder, UseShellExecute = false });
            commit.WaitForExit();
            return commit.ExitCode;
        }
        if (args.Length == 1 && args[0] == "uninstall")
        {
            foreach (Type type in Assembly.LoadFrom(installer).GetTypes())
                if (type.IsDefined(typeof(RunInstallerAttribute)))
                    ((Installer)Activator.CreateInstance(type)).Uninstall(new Hashtable());
            Registry.LocalMachine.DeleteSubKeyTree(ProgramKey, false);
            if (Directory.Exists(icons)) Directory.Delete(icons, true);
            return 0;
        }
        Console.Error.WriteLine("usage: Setup.exe install|uninstall");
        return 1;
    }

    static void PutIcon(string path)
    {
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankFolderIcon.ico"), path, true);
    }
}
