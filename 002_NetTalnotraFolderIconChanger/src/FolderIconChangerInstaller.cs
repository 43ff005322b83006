/*
 * Registers a managed assembly with COM after an install is committed, and unregisters it on
 * uninstall, by running a ComRegister.exe found in the same folder as the executing assembly. Both
 * hooks build that path, pass /register or /unregister with the fixed assembly display name, wait
 * for the process to exit, and treat a negative exit code as failure. Commit errors are rethrown
 * so the install reports them, while uninstall errors are swallowed so removal continues.
 */
using System;
using System.Collections;
using System.Diagnostics;

namespace Net.Talnotra.FolderIconChanger
{
    /// <summary>
    /// RunInstaller(true) lets installer tools discover and run this class during setup.
    /// </summary>
    [System.ComponentModel.RunInstaller(true)]
    public class FolderIconChangerInstaller : System.Configuration.Install.Installer
    {
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Passed wrapped in quotes so the commas and spaces of the display name reach
        /// ComRegister.exe as one argument.
        /// </summary>
        private const string TargetAssemblyName = "FolderIconChanger, Version=1.7.3.3, Culture=neutral, PublicKeyToken=8bef33aba4cdebf4";

        /// <summary>
        /// InitializeComponent is not called here, so components stays null and Dispose skips it.
        /// </summary>
        public FolderIconChangerInstaller()
        {
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure the base class is disposed even if disposing the
            // container throws.
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        //インストーラークラスはデザイナでの編集ができないので独自にInitializeComponentを記述します。
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        protected override void OnCommitted(IDictionary savedState)
        {
            // The base commit runs first, so COM registration happens only after it completes.
            base.OnCommitted(savedState);
            try
            {
                // ComRegister.exe へのパスを取得する
                string dir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
                string comRegFullPath =System.IO.Path.Combine(dir, "ComRegister.exe");
                if (!System.IO.File.Exists(comRegFullPath)) {
                    throw new System.NotSupportedException("ComRegister.exe が見つかりませんでした。");
                }
                // ComRegister.exe の起動
                string args ="/register \"" + TargetAssemblyName + "\"";
                using (Process proc = Process.Start(comRegFullPath, args)) {
                    // ComRegister.exe の終了まで待つ
                    proc.WaitForExit();
                    // ComRegister.exe の終了コードをチェック
                    if (proc.ExitCode < 0) {
                        // Only negative exit codes count as failure, so zero and any positive code
                        // are accepted.
                        throw new System.NotSupportedException("ComRegister.exe が無事に終了しませんでした。");
                    }
                }

            }
            catch (Exception ex)
            {
                // This also catches the NotSupportedExceptions thrown above, so their text ends up
                // appended to this message.
                throw new System.NotSupportedException("マネージアセンブリを COM に登録する事が出来ませんでした。" + ex.Message);
            }
        }

        public override void Uninstall(IDictionary savedState)
        {
            // The base uninstall runs before unregistration, and a failure in it skips the
            // unregister step entirely.
            base.Uninstall(savedState);

            try
            {

                string dir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
                string comRegFullPath = System.IO.Path.Combine(dir, "ComRegister.exe");
                if (!System.IO.File.Exists(comRegFullPath)) {
                    throw new System.NotSupportedException("ComRegister.exe が見つかりませんでした。");
                }
                // ComRegister.exe の起動
                string args = "/unregister \"" + TargetAssemblyName + "\"";
                using (Process proc = Process.Start(comRegFullPath, args)) {
                    // ComRegister.exe の終了まで待つ
                    proc.WaitForExit();
                    // ComRegister.exe の終了コードをチェック
                    if (proc.ExitCode < 0) {
                        throw new System.NotSupportedException("ComRegister.exe が無事に終了しませんでした。");
                    }
                }

            }

            catch (Exception)
            {
                //マネージレジストリへの登録の解除を無視する

            }
        }
    }
}
