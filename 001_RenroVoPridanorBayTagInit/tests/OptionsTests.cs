/*
 * Checks frmOptions and AppConfig persistence against the settings file in the tests' own folder.
 * The theory sets one text box and presses OK. It then expects either the value to reach
 * App.Configuration, or the form to stay open with the offending page, header and box brought
 * forward after a dialog captioned RFID Core Settings is closed. The fact deletes the settings
 * file to check the first-start defaults, then checks that a later start reads an edited value
 * back.
 */
using System.IO;
using System.Windows.Forms;
using RenroVo.Pridanor.TagVerify;
using Xunit;

namespace RenroVo.Pridanor.BayTagInit.Tests
{
    public class OptionsTests
    {
        /// <summary>
        /// The bounds 3 and 20 are accepted, and 2.99 and 20.01 are refused, so the write-timeout
        /// range is inclusive at both ends.
        /// </summary>
        [Theory]
        [InlineData("txtRFIDWriteTimeout", "3", null)]
        [InlineData("txtRFIDWriteTimeout", "20", null)]
        [InlineData("txtRFIDWriteTimeout", "2.99", "TabGeneral")]
        [InlineData("txtRFIDWriteTimeout", "20.01", "TabGeneral")]
        [InlineData("txtName", " ", "TabGeneral")]
        [InlineData("txtCoreRemoteUri", "core-server", "TabGeneral")]
        [InlineData("txtTxPower", "30", null)]
        [InlineData("txtTxPower", "30.01", "TabCentral")]
        public void OkChecksEachFieldAgainstItsRule(string Field, string Text, string BadPage)
        {
            Station.Field(false);
            MxeControl mxe = new MxeControl();
            using (frmOptions options = new frmOptions(false, ref mxe))
            using (Dialogs dialogs = new Dialogs())
            {
                options.Show();
                TextBox box = Station.Private<TextBox>(options, Field);
                box.Text = Text;
                dialogs.ThenClose("RFID Core Settings");
                options.btnOK.PerformClick();

                // Only the two fields in the dictionary below map to AppConfig properties, so
                // every accepting case must use one of them or the lookup throws.
                if (BadPage == null)
                {
                    Assert.Equal(DialogResult.OK, options.DialogResult);
                    Assert.Equal(Text, typeof(AppConfig).GetProperty(new System.Collections.Generic.Dictionary<string, string>
                        { ["txtRFIDWriteTimeout"] = "RFIDWriteTimeout_Seconds", ["txtTxPower"] = "TxPower_dBm" }[Field]).GetValue(App.Configuration).ToString());
                }
                else
                {
                    Assert.True(dialogs.Done);
                    Assert.Equal(DialogResult.None, options.DialogResult);
                    Assert.Equal(BadPage, options.TabControl1.SelectedTab.Name);
                    Assert.Equal(BadPage == "TabGeneral" ? "General Settings" : "Central Settings", options.lblHeader.Text);
                    Assert.Same(box, options.ActiveControl);
                }
                options.Close();
            }
        }

        [Fact]
        public void TheFirstStartWritesTheDefaultsAndALaterStartKeepsAnEditedValue()
        {
            string file = Station.SettingsFile;
            File.Delete(file);
            AppConfig first = new AppConfig();
            first.Initialize();
            Assert.Equal("001", first.BayTag_Warehouse);
            Assert.Contains("\"BayTag_Warehouse\": \"001\"", File.ReadAllText(file));

            // Replacing the quoted 001 edits only the warehouse. TxPower_dBm still reads 21, the
            // value the first start wrote into the freshly deleted file.
            File.WriteAllText(file, File.ReadAllText(file).Replace("\"001\"", "\"W07\""));
            AppConfig later = new AppConfig();
            later.Initialize();
            Assert.Equal("W07", later.BayTag_Warehouse);
            Assert.Equal(21, later.TxPower_dBm);
        }
    }
}
