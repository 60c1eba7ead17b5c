/*
 * Tests ItemPickerForm, a dialog that lists AddressRecords so the user can pick one by index.
 * Record fills five text parts of an AddressRecord, and the list is expected to show them joined
 * in that order, with empty parts adding nothing. The private list box and double-click handler
 * are reached by reflection. Show drives the modal dialog from inside its Shown event, with a
 * timer that cancels it so that a test cannot hang.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

public class ItemPickerFormTests
{
    private static AddressRecord Record(string todofu, string shikuchoson, string tyoikika, string biru, string office)
    {
        AddressRecord record = new AddressRecord();
        record.SetTodofuKanji(todofu);
        record.SetShikuchosonKanji(shikuchoson);
        record.SetTyoikikaKanji(tyoikika);
        record.SetBiruKanji(biru);
        record.SetShinjikicho(office);
        return record;
    }

    private static readonly AddressRecord[] Records =
    {
        Record("東京都", "千代田区", "丸の内", "", ""),
        Record("大阪府", "大阪市北区", "梅田", "ビル", "本社"),
        Record("北海道", "札幌市", "", "", ""),
    };

    private static ListBox ListOf(ItemPickerForm form)
    {
        FieldInfo field = typeof(ItemPickerForm).GetField("contractsListBox", BindingFlags.NonPublic | BindingFlags.Instance);
        return (ListBox)field.GetValue(form);
    }

    // Runs the answer once the dialog is up; a dialog the answer fails to close is cancelled.
    private static DialogResult Show(ItemPickerForm form, Action answer)
    {
        // After 5000 ms, setting DialogResult ends ShowDialog with Cancel, so an answer that fails
        // to close the dialog turns into a failed OK assertion instead of a blocked run.
        Timer fallback = new Timer { Interval = 5000 };
        fallback.Tick += (sender, e) => form.DialogResult = DialogResult.Cancel;
        form.Shown += (sender, e) =>
        {
            // Started in Shown, the Windows Forms timer ticks on the dialog's own modal message
            // loop, after the form is visible.
            fallback.Start();
            answer();
        };
        DialogResult result = form.ShowDialog();
        // The timer is disposed once ShowDialog returns, so it cannot tick against the closed
        // form.
        fallback.Dispose();
        return result;
    }

    [Fact]
    public void ListsEachRecordsAddressAndOfficeInItsBrackets()
    {
        using (ItemPickerForm form = new ItemPickerForm(Records))
        {
            // The title is the count between two hidden strings; the brackets are hidden too.
            Assert.Equal("3", form.Text);
            // The third record shows only three parts, because its empty parts and office
            // contribute no text.
            Assert.Equal(new object[] { "東京都千代田区丸の内", "大阪府大阪市北区梅田ビル本社", "北海道札幌市" }, ListOf(form).Items.Cast<object>());
        }
    }

    [Fact]
    public void OkReturnsThePickedIndexAfterTheFirstWasPreselected()
    {
        using (ItemPickerForm form = new ItemPickerForm(Records))
        {
            int preselected = -1;
            // The selection is read before it is changed, which shows the form selects index 0 by
            // itself; clicking AcceptButton then closes with OK.
            Assert.Equal(DialogResult.OK, Show(form, () =>
            {
                preselected = ListOf(form).SelectedIndex;
                ListOf(form).SelectedIndex = 1;
                ((Button)form.AcceptButton).PerformClick();
            }));
            Assert.Equal(0, preselected);
            Assert.Equal(1, form.GetSelectedIndex());
        }
    }

    [Fact]
    public void DoubleClickReturnsThePickedIndex()
    {
        using (ItemPickerForm form = new ItemPickerForm(Records))
        {
            Assert.Equal(DialogResult.OK, Show(form, () =>
            {
                ListOf(form).SelectedIndex = 2;
                // The private handler is invoked directly with the list as sender instead of
                // simulating a mouse double-click.
                typeof(ItemPickerForm).GetMethod("OnListDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(form, new object[] { ListOf(form), EventArgs.Empty });
            }));
            Assert.Equal(2, form.GetSelectedIndex());
        }
    }
}
