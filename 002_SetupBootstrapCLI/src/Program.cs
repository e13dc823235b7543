/*
 * Removes every installed product related to two upgrade codes through Windows Installer, then
 * writes an embedded MSI resource to a temp file and runs it with msiexec. With exactly one
 * argument, /extractmsi, it skips removal and copies that package next to the working directory
 * instead. The temp file is deleted afterwards in both modes.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Reflection;
using System.Text;
using System.Collections.Generic;

namespace SetupBootstrapCLI {

	internal static class Program {

		/// <summary>
		/// Uninstall removes every product that Windows Installer relates to each of these codes.
		/// </summary>
		private const string _sdkUpgradeCode = "{8D3D6681-165C-4886-9BBB-E46F4EF72C2E}";
		private const string _redistUpgradeCode = "{7B3E0948-974A-4A25-832D-9B42C0752AEE}";


		[DllImport("msi.dll", SetLastError = true)]
		static extern int MsiEnumProducts(
		int iProductIndex,
		StringBuilder lpProductBuf);

		/// Return Type: DWORD->unsigned int
		///strUpgradeCode: LPTSTR->TCHAR*
		///reserved: DWORD->unsigned int
		///iIndex: DWORD->unsigned int
		///sbProductCode: LPTSTR->TCHAR*
		[DllImportAttribute("msi.dll", CharSet = CharSet.Auto, SetLastError = true)]
		private static extern uint MsiEnumRelatedProducts(
				string strUpgradeCode,
				int reserved,
				int iIndex,
				StringBuilder sbProductCode);

		[DllImport("msi.dll", CharSet = CharSet.Unicode)]
		private static extern int MsiGetProductInfo(
					string product,    //the guid of the product
					string property,   //product info type
					[Out] StringBuilder valueBuf,   //buffer
					ref int len);    //buffer length

		[DllImport("msi.dll", CharSet = CharSet.Auto, SetLastError = true)]
		static extern uint MsiInstallProduct(
			string packagePath,
			string commandLine);

		[DllImport("msi.dll", CharSet = CharSet.Auto, SetLastError = true)]
		private static extern uint MsiConfigureProduct(string product, int installLevel, uint installState);

		/// <summary>
		/// Values count up from ADVERTISED = 1, so ABSENT is 2 and LOCAL is 3.
		/// </summary>
		public enum MSI_INSTALLSTATE : uint { ADVERTISED = 1, ABSENT, LOCAL, SOURCE, DEFAULT }
		public enum MSI_INSTALLLEVEL : int { DEFAULT = 0, MINIMUM = 1, MAXIMUM = 0xffff }

		public enum MSI_ERROR : uint {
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

		[STAThread]
		static void Main(string[] args) {


			bool isExtracting = false;

			// Any other argument list, including extra arguments alongside the flag, leads to
			// removal and install.
			if(args.Length == 1 && args[0] == "/extractmsi") {
				isExtracting = true;
			}

			if (!isExtracting) {

				// Related products are removed before the new package is installed.
				Uninstall(_sdkUpgradeCode);
				Uninstall(_redistUpgradeCode);
			}

			// unpack redist msi
			string path = Unpack("Galvonia Windows Driver Package - Redist.msi");

			if (!isExtracting) {
				ExecuteInstaller(path);

			} else {

				// For example, entry assembly Setup.exe gives Setup.msi, a relative path, so it
				// lands in the current directory and overwrites any existing file.
				string filename = Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly().Location) + ".msi";
				File.Copy(path, filename, true);	
			}
	
			File.Delete(path);

		
		}

		static string Unpack(string res) {

			string path = "";
			// The resource name is the namespace prefix plus the file name given by Main.
			var msiStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("SetupBootstrapCLI." + res);
			// A random name in the temp folder keeps separate runs from colliding.
			path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".msi");

			FileStream outStream = File.OpenWrite(path);
				
			byte[] buffer = new byte[4096];
			int red;

			// The copy uses 4096-byte chunks until Read returns 0 at the end of the stream.
			while ((red = msiStream.Read(buffer, 0, buffer.Length)) > 0) {
				outStream.Write(buffer, 0, red);
			}

			outStream.Close();
			msiStream.Close();

			return path;
		}

		static void ExecuteInstaller(string path) {

		
			// The package runs through Windows Installer's msiexec.
			var process = System.Diagnostics.Process.Start("msiexec.exe", "/i \"" + path + "\"");
			// Blocking here keeps the package file in place until msiexec exits, because Main
			// deletes it right after.
			process.WaitForExit();
		}

		static void Uninstall(string upgradeCode) {

			// 39 characters fit a braced 38-character GUID plus the terminator.
			StringBuilder strProductCode = new StringBuilder(39);
			MSI_ERROR lErr = MSI_ERROR.SUCCESS;
			List<string> productCodesList = new List<string>();
			int index = 0;
			// The index rises each call, and the loop stops at the first non-success result, such
			// as NO_MORE_ITEMS.
			while (lErr == MSI_ERROR.SUCCESS) {
				lErr = (MSI_ERROR)MsiEnumRelatedProducts(upgradeCode, 0, index, strProductCode);
				if (lErr == MSI_ERROR.SUCCESS) {
					productCodesList.Add(strProductCode.ToString());
				}
				index++;
			}

			foreach (string productCode in productCodesList) {

				// Setting the state to ABSENT at the default level uninstalls the product.
				lErr = (MSI_ERROR)MsiConfigureProduct(productCode, (int)MSI_INSTALLLEVEL.DEFAULT, (uint)MSI_INSTALLSTATE.ABSENT);
			}

		}

		
	}
}
