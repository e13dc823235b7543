/*
 * Exercises the button layout editor with real controls. Each test fills an article table, opens
 * the form, and adds buttons from grid rows, moves and deletes them, and saves. A new form then
 * shows what buttons.xml brought back. Drops and mouse clicks are imitated through reflection into
 * Windows Forms internals. The constructor gives each test its own empty working folder, since the
 * editor reads and writes buttons.xml there.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WeldeRix;
using Xunit;

// Drives the layout editor through its own buttons, as a user clicks them, in a fresh working
// folder, where the editor keeps buttons.xml.
public class FrmLayoutTests
{
    public FrmLayoutTests()
    {
        // A new folder per test keeps one test's buttons.xml out of the next; it becomes the
        // process's current directory.
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        Directory.SetCurrentDirectory(dir);
    }

    static DataTable Artikel()
    {
        DataTable t = new DataTable("Artikel");
        foreach (string c in new[] { "sparte", "warengruppe", "artnr", "bez1", "bez2" })
            t.Columns.Add(c);
        // bez1 ends in a space, so bez1 and bez2 together give the button text "Schnitzel Wiener
        // Art".
        t.Rows.Add("SPEI", "1", "101", "Suppe ", "klein");
        t.Rows.Add("SPEI", "1", "102", "Schnitzel ", "Wiener Art");
        return t;
    }

    static frmLayout Open(string sparte)
    {
        frmLayout f = new frmLayout(Artikel(), sparte);
        f.Show();
        return f;
    }

    static Button[] Buttons(Form f) { return f.Controls["panel1"].Controls.OfType<Button>().ToArray(); }

    static void Click(Form f, string name) { ((Button)f.Controls[name]).PerformClick(); }

    static void Add(Form f, int row)
    {
        DataGridView grid = (DataGridView)f.Controls["dgArtikel"];
        // Setting CurrentCell picks the article row that btnAddButton turns into a button.
        grid.CurrentCell = grid.Rows[row].Cells[0];
        Click(f, "btnAddButton");
    }

    // The drop at the end of a drag with the mouse, at a point of the panel.
    static void Drop(Form f, Button b, Point at)
    {
        Control panel = f.Controls["panel1"];
        // DragEventArgs carries screen coordinates, so the panel point is converted first.
        // OnDragDrop is protected and is reached by reflection, with the button itself as the
        // dragged data.
        Point s = panel.PointToScreen(at);
        typeof(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(panel,
            new object[] { new DragEventArgs(new DataObject(b), 0, s.X, s.Y, DragDropEffects.Move, DragDropEffects.Move) });
    }

    // A press and release of the left mouse button at (5, 5) of a button, handed to it as the window
    // system does (Mono's message queue), so that a drag the press starts takes the release.
    static void MouseClick(Button b)
    {
        Assembly forms = typeof(Control).Assembly;
        Type msg = forms.GetType("System.Windows.Forms.Msg");
        // XplatUI.PostMessage and the Msg type are internal, so both are looked up by name. The
        // two messages are queued, and DoEvents then delivers them.
        MethodInfo post = forms.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage",
            BindingFlags.Static | BindingFlags.NonPublic, null, new[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null);
        post.Invoke(null, new object[] { b.Handle, Enum.ToObject(msg, 0x201), (IntPtr)1, (IntPtr)0x50005 });
        post.Invoke(null, new object[] { b.Handle, Enum.ToObject(msg, 0x202), IntPtr.Zero, (IntPtr)0x50005 });
        Application.DoEvents();
    }

    [Fact]
    public void Buttons_added_moved_and_deleted_for_a_sparte_are_saved_and_open_again_from_buttons_xml()
    {
        frmLayout f = Open("SPEI");
        Add(f, 0);
        Add(f, 1);
        Button schnitzel = Buttons(f).Single(b => (string)b.Tag == "102");
        // The button dropped at (200, 150) is expected to come back at (202, 152) after saving.
        Drop(f, schnitzel, new Point(200, 150));
        // After both deletes and the final click on the Schnitzel button, only the button tagged
        // 102 is expected to be saved.
        Click(f, "btnDelete");
        MouseClick(Buttons(f).Single(b => (string)b.Tag == "101"));
        Click(f, "btnDelete");
        schnitzel.PerformClick();
        Click(f, "btnSaveLayout");
        f.Close();

        // A new form for the same sparte reads buttons.xml from the current folder.
        Button saved = Buttons(Open("SPEI")).Single();
        Assert.Equal("Schnitzel Wiener Art", saved.Text);
        Assert.Equal("102", saved.Tag);
        Assert.Equal(new Point(202, 152), saved.Location);
        Assert.Equal(new Size(105, 70), saved.Size);
    }

    [Fact]
    public void Saving_one_sparte_again_keeps_the_buttons_of_another()
    {
        // Each sparte is saved as its own table in buttons.xml, named after the sparte.
        frmLayout alkf = Open("ALKF");
        Add(alkf, 0);
        Click(alkf, "btnSaveLayout");

        frmLayout spei = Open("SPEI");
        Add(spei, 1);
        Click(spei, "btnSaveLayout");
        // Saving SPEI a second time, now with two buttons, replaces its table, while ALKF's single
        // button with tag 101 stays.
        Add(spei, 0);
        Click(spei, "btnSaveLayout");

        DataSet saved = new DataSet();
        saved.ReadXml("buttons.xml");
        Assert.Equal(new[] { "SPEI", "SPEI" }, saved.Tables["SPEI"].Rows.Cast<DataRow>().Select(r => (string)r["sparte"]));
        Assert.Equal("101", saved.Tables["ALKF"].Rows.Cast<DataRow>().Single()["tag"]);
    }
}
