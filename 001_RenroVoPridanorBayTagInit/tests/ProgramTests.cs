/*
 * Runs the main window frmMain end to end against the field file. Station.Field sets the tags and
 * whether a reader is present, and StartedMainWindow shows the form and pumps messages until the
 * reader is ready. Buttons and menu items are pressed with PerformClick, while Station.Pump waits
 * for labels to change. Dialogs answers password, message and options windows in the order queued,
 * and its Said list records what each showed. The tests therefore assert the sequence of dialogs
 * as well as labels, the field file after a write and the saved settings file.
 */
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using NorthernApex.Utility;
using RenroVo.Pridanor.TagVerify;
using Xunit;

namespace RenroVo.Pridanor.BayTagInit.Tests
{
    /// <summary>The program's jobs, run through its main window and the stand-in reader.</summary>
    public class ProgramTests
    {
        /// <summary>
        /// The form is created outside StartedMainWindow so that its maximized state can be checked
        /// before it is first shown.
        /// </summary>
        [Fact]
        public void StartsConnectsToTheReaderAndExits()
        {
            Station.Field(true);
            frmMain form = new frmMain();
            Assert.Equal(FormWindowState.Maximized, form.WindowState);
            Station.StartedMainWindow(form);
            // The control is fetched by reflection before Exit so that its state can still be
            // checked after the form is disposed.
            MxeControl mxe = Station.Private<MxeControl>(form, "mxeControl");

            Assert.Equal("Bay Tag Init", form.Text);
            Assert.StartsWith("Version: 1.0", form.lb_Version.Text);
            Assert.Equal("Serial Number: " + Station.Serial, form.lb_expl_SerialNumber.Text);
            // The serial number of the detected reader is expected to be stored in the
            // configuration.
            Assert.Equal(Station.Serial, App.Configuration.RFIDSerialNumber);

            form.mnuStrD_Exit.PerformClick();
            Assert.True(form.IsDisposed);
            Assert.False(mxe.IsRunning);
        }

        [Fact]
        public void ClearReadsTheBayTagInTheField()
        {
            Station.Field(true, Station.BayTagLine);
            using (frmMain form = Station.StartedMainWindow())
            {
                form.bt_ClearScreen.PerformClick();
                // The read timer is expected to run while the Clear read is in progress and to be
                // off once the tag data is shown.
                Assert.True(form.rfidTimer.Enabled);
                Assert.True(Station.Pump(() => form.lb_TagData.Text != ""));
                Assert.Equal("Wrhse: W01, Aisle: A02, Bay: B3", form.lb_TagData.Text);
                Assert.Equal("040257303141303242330007  E28011302000" + "3A410B520F13", form.lb_TagEPC.Text);
                Assert.False(form.rfidTimer.Enabled);
                form.Close();
            }
        }

        /// <summary>
        /// A field holding only the SGTIN line gives INVALID TAG, and a bay tag beside a second tag
        /// gives TOO MANY TAGS. The params array takes the remaining inline values as the field
        /// lines.
        /// </summary>
        [Theory]
        [InlineData("INVALID TAG", Station.SgtinTagLine)]
        [InlineData("TOO MANY TAGS", Station.BayTagLine, Station.SgtinTagLine)]
        public void ClearReportsATagThatIsNoBayTagAndTooManyTags(string Message, params string[] Field)
        {
            Station.Field(true, Field);
            using (frmMain form = Station.StartedMainWindow())
            {
                form.bt_ClearScreen.PerformClick();
                Assert.True(Station.Pump(() => form.lb_ResultMsg.Text != ""));
                Assert.Equal(Message, form.lb_ResultMsg.Text);
                form.Close();
            }
        }

        [Fact]
        public void InitWritesTheBayTagToABlankTag()
        {
            // Field returns the path of the field file so that the test can read back what the
            // write saved.
            string field = Station.Field(true, Station.BlankTagLine);
            using (frmMain form = Station.StartedMainWindow())
            {
                form.bt_InitTag.PerformClick();
                Assert.True(Station.Pump(() => form.lb_ResultMsg.Text == "SUCCESS"));
                Assert.Equal(Color.Green, form.lb_ResultMsg.BackColor);
                // The write saves the words without dots, so the expected line has none. Trim
                // drops the newline that WriteAllLines adds.
                Assert.Equal("3108040230303146464646460000 E280113020000A410B520F13", File.ReadAllText(field).Trim());

                // Clear reads back the tag the write just saved, so the written content is checked
                // through the program's own decoding as well as word for word.
                form.bt_ClearScreen.PerformClick();
                Assert.True(Station.Pump(() => form.lb_TagData.Text != ""));
                Assert.Equal("Wrhse: 001, Aisle: FFF, Bay: FF", form.lb_TagData.Text);
                form.Close();
            }
        }

        /// <summary>
        /// The second case's field line is exactly the line a successful Init writes in the test
        /// above. Init finds that content already on the tag and reports Verified.
        /// </summary>
        [Theory]
        [InlineData("More than one tag was found (2 tags found).   Remove all but one tag from Read Zone", Station.BlankTagLine, Station.SgtinTagLine)]
        [InlineData("Verified", "3108040230303146464646460000 E280113020000A410B520F13")]
        public void InitRefusesTwoTagsAndReportsATagThatHoldsTheBayTag(string Message, params string[] Field)
        {
            string field = Station.Field(true, Field);
            using (frmMain form = Station.StartedMainWindow())
            {
                form.bt_InitTag.PerformClick();
                Assert.True(Station.Pump(() => form.lb_ResultMsg.Text != ""));
                Assert.Equal(Message, form.lb_ResultMsg.Text);
                // Both cases must leave the field file unchanged line for line, so neither outcome
                // writes to the tag.
                Assert.Equal(Field, File.ReadAllLines(field));
                form.Close();
            }
        }

        /// <summary>
        /// The access code is set to the EncryptStringSHA256 value of 4321 before the window
        /// starts. The three menu clicks then meet a wrong code, a cancel and the right code, in
        /// that order.
        /// </summary>
        [Fact]
        public void OptionsOpenOnlyWithTheAccessCodeAndApplyWhatOkSaves()
        {
            Station.Field(true);
            App.Configuration.InstalledResourceCode = Security.EncryptStringSHA256("4321");
            using (frmMain form = Station.StartedMainWindow())
            using (Dialogs dialogs = new Dialogs())
            {
                // After the wrong password, the RenleTro Global box is closed and the second
                // prompt is cancelled. The third prompt opens RFID Settings, where the header and
                // name are recorded, TxPower and the success-clear time are edited, and OK is
                // pressed.
                dialogs.ThenPassword("1234").ThenClose("RenleTro Global")
                       .Then("Enter Password", f => ((frmEnterPassword)f).btnCancel.PerformClick())
                       .ThenPassword("4321").Then("RFID Settings", f =>
                       {
                           frmOptions options = (frmOptions)f;
                           dialogs.Said.Add(options.lblHeader.Text + "|" + options.txtName.Text);
                           options.txtTxPower.Text = "25";
                           options.txtWriteSuccessScreenClear.Text = "2";
                           options.btnOK.PerformClick();
                       });
                form.mnuStrD_Options.PerformClick();
                form.mnuStrD_Options.PerformClick();
                form.mnuStrD_Options.PerformClick();

                Assert.True(dialogs.Done);
                // Said holds a dialog's msgbox_text where the form has one, else its caption. That
                // is why Invalid Password appears here for the box captioned RenleTro Global.
                Assert.Equal(new[] { "Enter Password", "Invalid Password", "Enter Password", "Enter Password", "RFID Settings", "General Settings|netTcp_Core" }, dialogs.Said);
                Assert.Equal(25, Station.Private<MxeControl>(form, "mxeControl").TxPower);
                // A clear time of 2 entered in the options is expected as a 2000 ms timer
                // interval, so that field is in seconds.
                Assert.Equal(2000, form.rfidTimer.Interval);
                // The saved JSON is expected to write the power with a decimal point, as 25.0.
                Assert.Contains("\"TxPower_dBm\": 25.0", File.ReadAllText(Station.SettingsFile));
                form.Close();
            }
        }

        [Fact]
        public void ChangingTheAccessCodeMakesTheNewCodeThePassword()
        {
            Station.Field(true);
            App.Configuration.InstalledResourceCode = Security.EncryptStringSHA256("4321");
            using (frmMain form = Station.StartedMainWindow())
            using (Dialogs dialogs = new Dialogs())
            {
                // Inside RFID Settings three changes are tried: a wrong current code, a mismatched
                // confirmation, then a valid change to 9999. Each of the first two raises a
                // Security box, which the two queued ThenClose steps close.
                dialogs.ThenPassword("4321").Then("RFID Settings", f =>
                {
                    frmOptions options = (frmOptions)f;
                    options.SecurityButton.PerformClick();
                    dialogs.Said.Add(options.lblHeader.Text);
                    foreach (string[] codes in new[] { new[] { "1111", "9999", "9999" }, new[] { "4321", "9999", "8888" }, new[] { "4321", "9999", "9999" } })
                    {
                        options.txtCurrentCode.Text = codes[0];
                        options.txtNewCode.Text = codes[1];
                        options.txtConfirmCode.Text = codes[2];
                        options.btnChangeResourceCode.PerformClick();
                    }
                    // The three code boxes are recorded after the valid change, and they are
                    // expected to be empty.
                    dialogs.Said.Add("cleared: " + options.txtCurrentCode.Text + options.txtNewCode.Text + options.txtConfirmCode.Text);
                    options.btnCancel.PerformClick();
                }).ThenClose("Security").ThenClose("Security")
                  .ThenPassword("4321").ThenClose("RenleTro Global")
                  .ThenPassword("9999").Then("RFID Settings", f => f.Close());
                form.mnuStrD_Options.PerformClick();
                form.mnuStrD_Options.PerformClick();
                form.mnuStrD_Options.PerformClick();

                Assert.True(dialogs.Done);
                Assert.Equal(new[] { "Enter Password", "RFID Settings", "Security Settings", "The current code is not correct",
                                     "The new code and its confirmation do not match", "cleared: ", "Enter Password", "Invalid Password",
                                     "Enter Password", "RFID Settings" }, dialogs.Said);
                // The settings file is expected to hold the EncryptStringSHA256 value of the new
                // code.
                Assert.Contains(Security.EncryptStringSHA256("9999"), File.ReadAllText(Station.SettingsFile));
                form.Close();
            }
        }
    }
}
