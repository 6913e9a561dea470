/*
 * Drives Form1 of the activation tool through its private controls, which it reaches by
 * reflection, and calls the WSAttivazione proxy directly against the service's records. Search
 * shows a new form, types a product code and clicks search, and the tests then read labels and the
 * unlock button's state. The last test unlocks ID 3 and so changes the service data that later
 * runs will see.
 */
using System.Reflection;
using System.Windows.Forms;
using GestioneAttivazioni;
using GestioneAttivazioni.wsattivazione;
using Xunit;

// Against the activation stand-in that services.sh serves on localhost, with its shipped records.
public class GestioneAttivazioniTests
{
    static T Field<T>(Form1 form, string name)
    {
        // GetField returns null for a misspelt or renamed field, and the call then throws, failing
        // the test.
        return (T)typeof(Form1).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
    }

    static Form1 Search(string code)
    {
        var form = new Form1();
        // Showing the form makes its buttons visible, and PerformClick raises Click only on a
        // button that can be selected.
        form.Show();
        Field<TextBox>(form, "tbxCodiceProdotto").Text = code;
        Field<Button>(form, "btnCerca").PerformClick();
        return form;
    }

    [Fact]
    public void ActivatedProductFillsTheLabelsAndEnablesUnlocking()
    {
        using (var form = Search("PRD-001"))
        {
            Assert.Equal("Rossi Mario", Field<Label>(form, "lblCliente").Text);
            Assert.Equal("1", Field<Label>(form, "lblIDAttivazione").Text);
            Assert.Equal("A1B2-C3D4-E5F6", Field<Label>(form, "lblCodiceAttivazione").Text);
            Assert.True(Field<Button>(form, "btnSblocca").Enabled);
        }
    }

    [Fact]
    public void ProductNotActivatedIsShownSo()
    {
        using (var form = Search("PRD-002"))
        {
            Assert.Equal("Prodotto non attivato", Field<Label>(form, "lblMessage").Text);
            Assert.Equal("", Field<Label>(form, "lblCodiceAttivazione").Text);
            Assert.False(Field<Button>(form, "btnSblocca").Enabled);
        }
    }

    [Fact]
    public void NotFoundSearchLeavesNoEarlierProductOnThePanel()
    {
        using (var form = Search("PRD-001"))
        {
            // Closes the "not found" message box once its modal loop runs.
            var timer = new Timer { Interval = 200 };
            timer.Tick += (sender, e) =>
            {
                foreach (Form open in Application.OpenForms)
                    if (open != form) { timer.Stop(); open.Close(); return; }
            };
            timer.Start();
            Field<TextBox>(form, "tbxCodiceProdotto").Text = "NO-SUCH";
            Field<Button>(form, "btnCerca").PerformClick();
            // These labels were filled by the PRD-001 search, so they must be empty after the
            // failed one.
            Assert.Equal("", Field<Label>(form, "lblCliente").Text);
            Assert.Equal("", Field<Label>(form, "lblIDAttivazione").Text);
            Assert.Equal("", Field<Label>(form, "lblCodiceAttivazione").Text);
        }
    }

    [Fact]
    public void UnknownProductComesBackWithoutCustomer()
    {
        Assert.Null(new WSAttivazione().CercaProdotto("NO-SUCH").Cliente);
    }

    [Fact]
    public void UnlockingClearsTheActivationAndUnknownIdsFail()
    {
        var service = new WSAttivazione();
        // The call returns 1 for a known activation ID and 0 for an unknown one, and unlocking ID
        // 3 leaves PRD-003 with an empty activation code.
        Assert.Equal(1, service.SbloccaAttivazione(3));
        Assert.Equal("", service.CercaProdotto("PRD-003").CodiceAttivazione);
        Assert.Equal(0, service.SbloccaAttivazione(99));
    }
}
