/*
 * Writes a param.ini into a fresh temporary folder and checks what ReadParamIni takes from it:
 * values of the [SYSTEM] and [HOGATEX] sections with surrounding spaces cut, REM lines ignored,
 * and values left unset when the file is absent.
 */
using System;
using System.IO;
using KasseModulReadParamIni;
using Xunit;

public class ReadParamIniTests
{
    static string WriteIni(string text)
    {
        // The trailing separator lets "param.ini" be appended by plain concatenation, and the same
        // string is handed to ReadParamIni.
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        Directory.CreateDirectory(dir);
        File.WriteAllText(dir + "param.ini", text);
        return dir;
    }

    [Fact]
    public void Reads_the_system_and_hogatex_sections()
    {
        // WG appears twice, 3 under [HOGATEX] and 99 under [OTHER]; the expected 3 shows that only
        // the right section counts, and " Kasse 1 " and " 9 " show that surrounding spaces are
        // cut.
        string dir = WriteIni(
            "[SYSTEM]\r\nPROGRAMMNAME= Kasse 1 \r\n[HOGATEX]\r\nHPFAD=C:\\hoga\\ \r\nFCHARGE=charge.dat\r\n" +
            "FGUEST=guest.dat\r\nFHOLE=hole.lim\r\nKPFAD=C:\\kasse\\\r\nWG=3\r\nWS=07\r\nWA=12\r\nPM=5\r\nCC= 9 \r\nTIP=1\r\n[OTHER]\r\nWG=99\r\n");
        var ini = new ReadParamIni(dir);
        Assert.Equal("Kasse 1", ini.ProgrammName);
        Assert.Equal("C:\\hoga\\", ini.HogatexPath);
        Assert.Equal("charge.dat", ini.HogatexChargeFile);
        Assert.Equal("guest.dat", ini.HogatexGuestFile);
        Assert.Equal("hole.lim", ini.FileHoleLim);
        Assert.Equal("C:\\kasse\\", ini.PfadKasse);
        Assert.Equal("3", ini.HogaWg);
        Assert.Equal("07", ini.HogaWs);
        Assert.Equal("12", ini.HogaWa);
        Assert.Equal("5", ini.HogaPm);
        Assert.Equal("9", ini.HogaCC);
        Assert.Equal("1", ini.HogaTip);
    }

    [Fact]
    public void Rem_lines_are_skipped_and_a_missing_file_leaves_the_values_unset()
    {
        var ini = new ReadParamIni(WriteIni("[HOGATEX]\r\nREM WG=1\r\nWG=2\r\n"));
        Assert.Equal("2", ini.HogaWg);

        // The folder does not exist: ProgrammName stays null, while reading HogatexPath throws.
        var none = new ReadParamIni(WriteIni("") + "missing" + Path.DirectorySeparatorChar);
        Assert.Null(none.ProgrammName);
        Assert.Throws<NullReferenceException>(() => none.HogatexPath);
    }
}
