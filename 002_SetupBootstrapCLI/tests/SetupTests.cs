using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

// Runs 002's and 005's exe under Mono as a user would, in a fresh working folder, with the Windows Installer
// stand-in of stubs/msi in place (msiexec.exe on PATH, the product list in MSI_PRODUCTS).
public class SetupTests : IDisposable {
	const string Cli = "002_SetupBootstrapCLI/src/bin/Debug/net48/SetupBootstrapCLI.exe";
	const string Interop = "005_SetupInterop/src/bin/Debug/net48/SetupInterop.exe";
	const string Redist = "{7B3E0948-974A-4A25-832D-9B42C0752AEE}", CommServer = "{F7D12162-9613-8507-10CE-7821D075F6ED}";
	static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
	readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

	public void Dispose() { Directory.Delete(dir, true); }

	void Run(string exe, string args) {
		var start = new ProcessStartInfo("mono", "\"" + Path.Combine(Root, exe) + "\" " + args) {
			UseShellExecute = false, WorkingDirectory = dir, RedirectStandardError = true };
		start.EnvironmentVariables["PATH"] = Path.Combine(Root, "stubs/msi") + ":" + Environment.GetEnvironmentVariable("PATH");
		start.EnvironmentVariables["MSI_PRODUCTS"] = Path.Combine(dir, "products");
		using (var p = Process.Start(start)) {
			string err = p.StandardError.ReadToEnd();
			p.WaitForExit();
			Assert.True(p.ExitCode == 0, err);
		}
	}

	[Theory]
	[InlineData(Cli, "SetupBootstrapCLI.msi")]
	[InlineData(Interop, "Galvonia Windows Driver Package 6.2.32.0 - Redistributable.msi", "Galvonia CommServerService 1.4.3.0 - Redistributable.msi")]
	public void ExtractWritesEachPackageToTheWorkingFolder(string exe, params string[] packages) {
		Run(exe, "/extractmsi");
		Assert.All(packages, name => Assert.True(new FileInfo(Path.Combine(dir, name)).Length > 0, name));
		Assert.False(File.Exists(Path.Combine(dir, "products")));
	}

	[Theory]
	[InlineData(Cli, Redist)]
	[InlineData(Interop, Redist, CommServer)]
	public void InstallRemovesRelatedProductsFirst(string exe, params string[] upgradeCodes) {
		string list = Path.Combine(dir, "products"), other = "{00000000-0000-0000-0000-000000000001}\t{00000000-0000-0000-0000-000000000002}\tOther\t1.0";
		// An older SDK (removed by its upgrade code) and another maker's product (kept).
		File.WriteAllLines(list, new[] { "{00000000-0000-0000-0000-000000000003}\t{8D3D6681-165C-4886-9BBB-E46F4EF72C2E}\tSDK\t1.0", other });
		Run(exe, "");
		string[] first = File.ReadAllLines(list);
		Assert.Equal(other, first[0]);
		Assert.Equal(upgradeCodes, first.Skip(1).Select(l => l.Split('\t')[1]));
		// The second run removes what the first installed before it installs the same products again.
		Run(exe, "");
		Assert.Equal(first, File.ReadAllLines(list));
	}
}
