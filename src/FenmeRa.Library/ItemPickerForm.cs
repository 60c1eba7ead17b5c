/*
 * Modal dialog for choosing one AddressRecord from several. The constructor fills a list box with
 * one line per record, in array order, and the load handler preselects the first line. OK or a
 * double-click then copies the list's SelectedIndex for GetSelectedIndex. Nothing sorts the list,
 * so the returned index is a position in the array that was passed in.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

public sealed class ItemPickerForm : System.Windows.Forms.Form
{
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Button okButton;
    private System.Windows.Forms.ListBox contractsListBox;
    private System.Windows.Forms.Button cancelButton;
    /// <summary>
    /// Stays 0 when the dialog is cancelled, so callers must check DialogResult before trusting
    /// GetSelectedIndex.
    /// </summary>
    private int selectedIndex;


    public ItemPickerForm(AddressRecord[] entries)
    {
        InitializeComponent();
        LoadEntries(entries);
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null) {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
        this.okButton = new System.Windows.Forms.Button();
        this.contractsListBox = new System.Windows.Forms.ListBox();
        this.cancelButton = new System.Windows.Forms.Button();
        this.SuspendLayout();
        //btnOk
        this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
        this.okButton.Location = new Point(296, 173);
        this.okButton.Name = ResourceStrings.gp(-962753680);
        this.okButton.Size = new System.Drawing.Size(80, 22);
        this.okButton.TabIndex = 1;
        this.okButton.Text = ResourceStrings.gp(-962753725);
        this.okButton.Click += new System.EventHandler(this.OnOkClick);
        //lbContractsList
        this.contractsListBox.HorizontalScrollbar = true;
        this.contractsListBox.ItemHeight = 12;
        this.contractsListBox.Location = new Point(15, 15);
        this.contractsListBox.Name = ResourceStrings.gp(-962749219);
        this.contractsListBox.Size = new System.Drawing.Size(445, 148);
        this.contractsListBox.TabIndex = 0;
        this.contractsListBox.DoubleClick += new System.EventHandler(this.OnListDoubleClick);
        //btnCancel
        this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.cancelButton.Location = new Point(382, 173);
        this.cancelButton.Name = ResourceStrings.gp(-962753720);
        this.cancelButton.Size = new System.Drawing.Size(80, 22);
        this.cancelButton.TabIndex = 2;
        this.cancelButton.Text = ResourceStrings.gp(-962753697);
        //frmContractSelect
        this.AcceptButton = this.okButton;
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
        this.CancelButton = this.cancelButton;
        this.ClientSize = new System.Drawing.Size(474, 207);
        this.ControlBox = false;
        this.Controls.Add(this.okButton);
        this.Controls.Add(this.contractsListBox);
        this.Controls.Add(this.cancelButton);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = ResourceStrings.gp(-962749391);
        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        this.Text = ResourceStrings.gp(-962749432);
        this.Load += new System.EventHandler(this.OnFormLoad);
        this.ResumeLayout(false);
    }

    public int GetSelectedIndex()
    {
        return selectedIndex;
    }

    private void LoadEntries(AddressRecord[] entries)
    {
        this.Text = ResourceStrings.gp(-962749415) + entries.Length.ToString() + ResourceStrings.gp(-962749328);
        int index;
        for (index = 0; index < entries.Length; index++) {
            String suffix = String.Empty;
            if (entries[index].GetShinjikicho() != String.Empty) {
                suffix = ResourceStrings.gp(-962749373) + entries[index].GetShinjikicho() + ResourceStrings.gp(-962753859);
            }
            // The four Kanji parts are joined with no separator between them.
            this.contractsListBox.Items.Add(entries[index].GetTodofuKanji() + entries[index].GetShikuchosonKanji() + entries[index].GetTyoikikaKanji() + entries[index].GetBiruKanji() + suffix);
        }
    }

    private void OnFormLoad(object sender, EventArgs e)
    {
        if (this.Owner != null) {
            this.Icon = this.Owner.Icon;
        }
        this.contractsListBox.SelectedIndex = 0;
    }

    private void OnListDoubleClick(object sender, System.EventArgs e)
    {
        this.selectedIndex = this.contractsListBox.SelectedIndex;
        // A double-click has no button result behind it, so the result is set here; OK closes
        // through its own DialogResult instead.
        this.DialogResult = System.Windows.Forms.DialogResult.OK;
        this.Close();
    }

    private void OnOkClick(object sender, System.EventArgs e)
    {
        this.selectedIndex = this.contractsListBox.SelectedIndex;
    }
}
