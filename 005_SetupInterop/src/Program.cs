/*
 * Removes every installed product related to three upgrade codes through the Windows Installer
 * API. It then extracts two MSI packages embedded as manifest resources into randomly named temp
 * files and installs them one after another with msiexec. With the single argument /extractmsi, it
 * skips both removal and installation and instead copies the extracted packages into the working
 * directory, naming them with the version strings from Versions. In both modes the temp copies are
 * deleted at the end.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Text;

namespace SetupInterop
{
    internal class Versions
    {
        /// <summary>
        /// These version strings appear only in the file names written in extract mode.
        /// </summary>
        public const string Ocx = "6.2.32.0";
        public const string Interop = "1.4.3.0";
    }
    internal static class Program
    {
        /// <summary>
        /// Passed as the installState of MsiConfigureProduct; only ABSENT is used here, which
        /// removes the product.
        /// </summary>
        public enum MSI_INSTALLSTATE : uint { ADVERTISED = 1, ABSENT = 2, LOCAL = 3, SOURCE = 4, DEFAULT = 5 }
        public enum MSI_INSTALLLEVEL : int { DEFAULT = 0, MINIMUM = 1, MAXIMUM = 65535 }
        /// <summary>
        /// Uninstall's enumeration loop stops at the first code other than SUCCESS, normally
        /// NO_MORE_ITEMS (259) once the index passes the last related product.
        /// </summary>
        public enum MSI_ERROR : uint
        {
            SUCCESS = 0,
            NOT_ENOUGH_MEMORY = 8,
            MORE_DATA = 234,
            NO_MORE_ITEMS = 259,
            INVALID_PARAMETER = 87,
            INSTALL_USEREXIT = 1602,
            INSTALL_FAILURE = 1603,
            UNKNOWN_PRODUCT = 1605,
            UNKNOWN_PROPERTY = 1608,
            BAD_CONFIGURATION = 1610
        }

        [DllImport("msi.dll", SetLastError = true)]
        static extern int MsiEnumProducts(int iProductIndex, StringBuilder lpProductBuf);

        /// <summary>
        /// Writes into sbProductCode the product code at position iIndex among the installed
        /// products that share the upgrade code.
        /// </summary>
        [DllImport("msi.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern UInt32 MsiEnumRelatedProducts(string strUpgradeCode,
            int reserved, int iIndex, StringBuilder sbProductCode);

        [DllImport("msi.dll", CharSet = CharSet.Unicode)]
        static extern int MsiGetProductInfo(string product, string property, [Out] StringBuilder valueBuf, ref int len);

        [DllImport("msi.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern uint MsiInstallProduct(string packagePath, string commandLine);

        [DllImport("msi.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern uint MsiConfigureProduct(string product, int installLevel, uint installState);

        /// <summary>
        /// Uninstall removes every installed product found under each of these upgrade codes.
        /// </summary>
        private const string _sdkUpgradeCode = @"{8D3D6681-165C-4886-9BBB-E46F4EF72C2E}";
        private const string _redistUpgradeCode = @"{7B3E0948-974A-4A25-832D-9B42C0752AEE}";
        private const string _interopUpgradeCode = @"{F7D12162-9613-8507-10CE-7821D075F6ED}";

        [STAThread]
        static void Main(string[] args)
        {
            bool extractMode = false;
            // Extract mode needs exactly one argument equal to /extractmsi; any other argument
            // list runs the normal uninstall-and-install path.
            if (args.Length == 1 && args[0] == "/extractmsi")
            {
                extractMode = true;
            }

            if (!extractMode)
            {
                // Old products are removed before the new packages are unpacked and installed.
                Uninstall(_sdkUpgradeCode);
                Uninstall(_redistUpgradeCode);
                Uninstall(_interopUpgradeCode);
            }

            string redistPath = Unpack("Galvonia Windows Driver Package - Redist.msi");
            string commservicePath = Unpack("Galvonia CommServerService.msi");

            if (!extractMode)
            {
                // Each package runs through msiexec and is waited on, so the second
                // never starts until the first has exited.
                Install(redistPath);
                Install(commservicePath);
            }
            else
            {
                string redistPathTarget = "Galvonia Windows Driver Package " + Versions.Ocx + " - Redistributable.msi";
                // Passing true lets a rerun overwrite earlier copies in the current directory.
                System.IO.File.Copy(redistPath, redistPathTarget, true);

                string commservicePathTarget = "Galvonia CommServerService " + Versions.Interop+ " - Redistributable.msi";
                System.IO.File.Copy(commservicePath, commservicePathTarget, true);
            }
        
            // Install blocks until msiexec exits, so these deletes run only after both installs
            // have finished.
            System.IO.File.Delete(redistPath);
            System.IO.File.Delete(commservicePath);
        }

        /// <summary>
        /// Copies the named embedded resource, prefixed with the SetupInterop namespace, in
        /// 4096-byte chunks into a new temp file and returns that file's path.
        /// </summary>
        private static string Unpack(string res)
        {
            string path = "";

            var s = System.Reflection.Assembly.GetExecutingAssembly()
                .GetManifestResourceStream("SetupInterop."+res);

            // Appending .msi gives the random temp name the extension the installer packages
            // carry.
            path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName() + ".msi");
            var fs = System.IO.File.OpenWrite(path);

            var buffer = new byte[4096];
            int read = 0;
            while((read = s.Read(buffer, 0, buffer.Length)) > 0)
            {
                fs.Write(buffer, 0, read);
            }
            // The file is closed before its path is returned, so its data is flushed before
            // msiexec opens it.
            fs.Close();
            s.Close();

            return path;
        }

        /// <summary>
        /// Starts the given path through Process.Start and blocks until that process exits.
        /// </summary>
        private static void ExecuteInstaller(string path)
        {
            var p = Process.Start(path);
            p.WaitForExit();
        }

        private static void Install(string msiPath)
        {
            // The path is quoted because the temp directory may contain spaces.
            using (var proc = Process.Start("msiexec.exe", String.Format(@"/i ""{0}""", msiPath)))
            {
                proc.WaitForExit();
            }
        }

        private static void Uninstall(string upgradeCode)
        {
            // A capacity of 39 holds a braced GUID product code of 38 characters plus the
            // terminating null.
            var sb = new StringBuilder(39);
            MSI_ERROR ret = MSI_ERROR.SUCCESS;

            var products = new List<string>();
            // All related product codes are collected before any removal starts, so the
            // enumeration index never advances while products are being removed.
            for (int i = 0; ret == MSI_ERROR.SUCCESS; i++)
            {
                ret = (MSI_ERROR)MsiEnumRelatedProducts(upgradeCode, 0, i, sb);
                if (ret == MSI_ERROR.SUCCESS)
                    products.Add(sb.ToString());
            }

            // Setting the install state to ABSENT removes each collected product in turn.
            foreach (var product in products)
            {
                // Uninstall the product.
                ret = (MSI_ERROR)MsiConfigureProduct(product, (int)MSI_INSTALLLEVEL.DEFAULT, (uint)MSI_INSTALLSTATE.ABSENT);
            }
        }
    }
}
