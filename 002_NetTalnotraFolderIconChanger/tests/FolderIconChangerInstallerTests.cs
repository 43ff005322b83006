/*
 * Tests that committing the installer records the shell extension in the approved list and as a
 * folder context-menu handler, and that uninstalling removes both. A second test moves
 * ComRegister.exe out of the way and checks that commit then throws while uninstall still
 * completes. xUnit builds a new test class instance for each test, so the constructor runs before
 * every test.
 */
using System;
using System.Collections;
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace Net.Talnotra.FolderIconChanger
{
    /// <summary>
    /// The installer class as the setup hosts it, with ComRegister.exe and FolderIconChanger.dll
    /// beside it and the registry of the test run.
    /// </summary>
    public class FolderIconChangerInstallerTests
    {
        const string Approved = @"Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved";
        const string Handler = @"Directory\shellex\ContextMenuHandlers\FolderIconChanger";
        const string ClassName = "{8e14ab4d-2df4-4a68-a1d1-5722adeaf136}";

        /// <summary>The setup calls OnCommitted once the files are in place.</summary>
        class CommittedInstaller : FolderIconChangerInstaller
        {
            /// <summary>
            /// OnCommitted is protected, so this subclass exposes it and passes an empty state
            /// dictionary.
            /// </summary>
            public void Commit() => OnCommitted(new Hashtable());
        }

        public FolderIconChangerInstallerTests()
        {
            // Windows itself carries the shell's list of approved extensions.
            Registry.LocalMachine.CreateSubKey(Approved).Close();
        }

        [Fact]
        public void CommitRegistersTheExtensionAndUninstallRemovesIt()
        {
            new CommittedInstaller().Commit();
            using (RegistryKey approved = Registry.LocalMachine.OpenSubKey(Approved))
                Assert.Equal("FolderIconChanger", approved.GetValue(ClassName));
            using (RegistryKey handler = Registry.ClassesRoot.OpenSubKey(Handler))
                Assert.Equal(ClassName, handler.GetValue(""));

            new FolderIconChangerInstaller().Uninstall(new Hashtable());
            using (RegistryKey approved = Registry.LocalMachine.OpenSubKey(Approved))
                Assert.Null(approved.GetValue(ClassName));
            // Uninstall must delete the whole handler key, not just clear its value.
            Assert.Null(Registry.ClassesRoot.OpenSubKey(Handler));
        }

        [Fact]
        public void WithoutComRegisterCommitFailsAndUninstallCompletes()
        {
            string helper = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ComRegister.exe");
            File.Move(helper, helper + ".aside");
            try
            {
                Assert.Throws<NotSupportedException>(() => new CommittedInstaller().Commit());
                new FolderIconChangerInstaller().Uninstall(new Hashtable());
            }
            finally
            {
                // Runs even when an assertion fails, so later tests still find the helper.
                File.Move(helper + ".aside", helper);
            }
        }
    }
}
