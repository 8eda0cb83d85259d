/*
 * Main kiosk form for a single RFID reader that reads one tag at a time and writes a fixed bay-tag
 * template onto it. OnLoad sets up logging, finds a USB reader, saves its serial number to the
 * configuration and creates the MxeControl through InitializeConnectionForm, which subscribes four
 * reader events. Reader events come in off the UI thread; each handler re-posts itself with
 * BeginInvoke and then updates the labels. The Clear button starts a read and flashes the status
 * label through rfidTimer, and the Init button starts a write of initBayTag. The Options menu
 * item, behind a password, may restart the reader or change its power and the timer interval.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO.Ports;
using System.Windows.Forms;
using NorthernApex.FTDI;
using NorthernApex.Logger;
using NorthernApex.RFID.ThingMagic;
using NorthernApex.RFID.ThingMagic.C1G2;
using NorthernApex.Threading;
using NorthernApex.Utility;
using RenroVo.Pridanor.TagVerify;
using RenroVo.Pridanor.TagVerify.Properties;
using NorthernApex.RFID.EPCglobal.TDS;
using RenroVo.Pridanor.TagStructure;
using System.Threading;

namespace RenroVo.Pridanor.BayTagInit
{
    /// <summary>
    /// Tag verify main form
    /// </summary>
    public class frmMain : Form
    {
        #region private fields and controls
        /// <summary>
        /// This is true when the app is ready to initialized tags
        /// </summary>
        public bool AppReady => RFIDReady;
        /// <summary>
        /// This is true when the RFID reader is connected
        /// </summary>
        public bool RFIDReady
        {
            // Reports false while no reader control exists, so callers need not check for null
            // before asking whether the reader is connected.
            get { return (this.mxeControl == null) ? false : this.mxeControl.IsConnected; }
        }

        private PridanorBay currentBay;
        /// <summary>
        /// Template written by every Init press; it is built once near the end of OnLoad from the
        /// configured warehouse and fixed aisle, bay and antenna values.
        /// </summary>
        private BayTag96 initBayTag;
        /// <summary>
        /// Holds the last read that returned exactly one tag; reads with zero or several tags leave
        /// it unchanged.
        /// </summary>
        private NorthernApex.RFID.ThingMagic.C1G2.RFIDTag currentRFIDTag;
        /// <summary>
        /// The instance created here is replaced in InitializeConnectionForm; event handlers are
        /// attached only to that replacement.
        /// </summary>
        private MxeControl mxeControl = new MxeControl();
        /// <summary>
        /// Stays empty until DetectUSBReader fills it; when empty, InitializeConnectionForm creates
        /// the reader control but does not start it.
        /// </summary>
        private string detectedSerialPort = string.Empty;
        private IContainer components;
        private Panel pn_Top;
        private PictureBox pb_LogoRenleTro;
        private TabControl c_TabControl;
        private TabPage t_BayTagInit;
        internal TableLayoutPanel tl_StatusBar;
        internal Label lb_RFIDSerialNumber;
        internal Label lb_expl_SerialNumber;
        internal Label lb_expl_CoreURI;
        internal Label lb_Version;
        internal Button bt_Menu;
        internal System.Windows.Forms.Timer rfidTimer;
        internal ContextMenuStrip ctxt_MainMenu_StrD;
        internal ToolStripMenuItem mnuStrD_Options;
        internal ToolStripSeparator mnuStrD_Sep1;
        internal ToolStripMenuItem mnuStrD_Exit;
        internal Button bt_ClearScreen;
        internal Button bt_InitTag;
        internal Label lb_ResultMsg;
        internal Label lb_TagData;
        internal Label lb_TagEPC;
        PictureBox pictureBox2;
        #endregion

        #region construction / destruction
        /// <summary>
        /// Class contstructor
        /// </summary>
        public frmMain()
        {
            InitializeComponent();

            // Registers the BayTag96 factory before OnLoad needs to convert tags; OnLoad registers
            // it again.
            RenroVo.Pridanor.TagStructure.BayTag96Factory.Register();

            // make this a fixed window
            this.WindowState = FormWindowState.Maximized;
            // Fixed size mode with a 1-pixel-high item size shrinks the tab headers so only the
            // page content shows.
            this.c_TabControl.SizeMode = TabSizeMode.Fixed;
            this.c_TabControl.ItemSize = new Size(0, 1);
        }
        #endregion

        #region form load / save operations
        /// <summary>
        /// OnLoad routine to intialize the UI
        /// </summary>
        /// <param name="e"></param>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Logging is set up first so that any error caught later in this method is written by
            // the configured file logger.
            SetLoggingLevel();

            this.lb_TagEPC.Text = null;
            this.lb_TagData.Text = null;

            // Registered again here, before any tag read can call TryConvertTagHexToBayTag96.
            RenroVo.Pridanor.TagStructure.BayTag96Factory.Register();

            try
            {
                this.lb_Version.Text = string.Format("Version: {0}", RenroVo.Pridanor.TagVerify.AppConfig.AssemblyInfo.Version);

                RefreshUI();

                // Detect the presence of any Mercury RFID slave readers
                MxeControl.DetectUSBReader(out this.detectedSerialPort);
                // A detected port is written back to the configuration, so the Options dialog and
                // later runs start from that serial number; when nothing is detected the saved
                // value is kept.
                if (!string.IsNullOrEmpty(this.detectedSerialPort))
                {
                    App.Configuration.RFIDSerialNumber = this.detectedSerialPort;
                    App.Configuration.Write();
                }

                // Configuration seconds become timer milliseconds, e.g. 1.25 s gives 1250; the
                // cast drops any fraction of a millisecond.
                this.rfidTimer.Interval = (int)(App.Configuration.WriteSuccessScreenClear_Seconds * 1000);
                SetRfidReaderConnection();

                // Must run after detection because it starts the reader only when
                // detectedSerialPort has a value.
                InitializeConnectionForm();

                this.c_TabControl.SelectedTab = this.t_BayTagInit;

                // Built last in the try block; if an earlier step throws, the catch logs the error
                // and this template is not created.
                this.initBayTag = new RenroVo.Pridanor.TagStructure.BayTag96
                    (
                        FilterValue: BayTag96.FilterValues.SingleItem,
                        Warehouse: App.Configuration.BayTag_Warehouse,
                        Aisle: "FFF",
                        Bay: "FF",
                        AntennaConfig: 0
                    );
            }
            catch (Exception ex)
            {
                AppLogger.LogMsgUncond(
                    LogLevel.Error,
                    "{0}.{1}(error): {2}",
                    this.Name,
                    "On Form Load",
                    ex);
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            // Runs after the base closing logic and passes the current reader control, with a 4000
            // value, to the shared thread manager.
            ThreadManager.ShutdownThreads(4000, mxeControl);
        }

        #endregion

        #region asset tag reading / writing
        /// <summary>
        /// This method shuts down any existing master reader control and
        /// creates a new one.  If a USB reader was detected the reader is
        /// started.  When tags are read the RFIDTagsRead delegate will be
        /// called.
        /// </summary>
        private void InitializeConnectionForm()
        {
            // Any failure while replacing or starting the reader is logged, not thrown, so form
            // loading continues.
            try
            {
                if (this.mxeControl != null)
                {
                    if (this.mxeControl.IsRunning) { this.mxeControl.Shutdown(); }
                    // A short pause after Shutdown before the old instance is dropped and a new
                    // one is created.
                    System.Threading.Thread.Sleep(500);
                    this.mxeControl = null;
                }

                this.mxeControl = new MxeControl();
                this.mxeControl.ConnectionStatusChanged += this.MasterReader_OnConnectionStatusChanged;
                this.mxeControl.RFIDProcessTimeout += this.MasterReader_OnRFIDProcessTimeout;
                this.mxeControl.RFIDTagsRead += this.MasterReader_OnRFIDTagsRead;
                this.mxeControl.TagWriteResponse += this.MasterReader_OnTagWriteResponse;

                // Serial number, transmit power and antenna are set before Start so the reader
                // starts with them.
                if (!String.IsNullOrWhiteSpace(this.detectedSerialPort))
                {
                    this.mxeControl.SerialNumber = this.detectedSerialPort;
                    this.mxeControl.TxPower = App.Configuration.TxPower_dBm;
                    this.mxeControl.Antenna = Antennas.CrossedDipole1;
                    this.mxeControl.Start();
                }
            }
            catch (Exception ex)
            {
                AppLogger.LogMsgUncond(
                    LogLevel.Error,
                    "{0}.{1}(error): {2}",
                    this.Name,
                    "Initializing Master RFID Reader",
                    ex);
            }
        }

        /// <summary>
        /// Handlers are detached before the blocking shutdown so no event from the closing reader
        /// reaches the form; the field is then set to null, which RFIDReady and RefreshUI treat as
        /// no reader.
        /// </summary>
        private void ShutdownConnectionForm()
        {
            try
            {
                if (this.mxeControl != null)
                {
                    this.mxeControl.ConnectionStatusChanged -= this.MasterReader_OnConnectionStatusChanged;
                    this.mxeControl.RFIDProcessTimeout -= this.MasterReader_OnRFIDProcessTimeout;
                    this.mxeControl.RFIDTagsRead -= this.MasterReader_OnRFIDTagsRead;
                    this.mxeControl.TagWriteResponse -= this.MasterReader_OnTagWriteResponse;
                    this.mxeControl.ShutdownWithWait(2000);
                }

                this.mxeControl = null;

            }
            catch (Exception ex)
            {
                AppLogger.LogMsgUncond(
                    LogLevel.Error,
                    "{0}.{1}(error): {2}",
                    this.Name,
                    "Shutting Down Connection With Master RFID Reader",
                    ex);
            }
        }
        #endregion
        #region mxe control event handlers
        private void SetRfidReaderConnection()
        {

        }

        private void MasterReader_OnConnectionStatusChanged(bool connected)
        {
            try
            {
                // Reader events can arrive on a worker thread; the call is queued onto the UI
                // thread with the same argument and this invocation returns at once.
                if (this.InvokeRequired)
                { this.BeginInvoke(new MxeControl.ConnectionStatusChangedDelegate(this.MasterReader_OnConnectionStatusChanged), new object[] { connected }); return; }

                // The connected flag itself is not used; RefreshUI reads the current state from
                // the reader control.
                this.RefreshUI();
            }
            catch (Exception ex)
            {
                AppLogger.LogMsgUncond(
                    LogLevel.Error,
                    "{0}.{1}(error): {2}",
                    this.Name,
                    "Displaying Rfid Reader Connection Status",
                    ex);
            }
        }

        /// <summary>
        /// Marshals to the UI thread and then hands the tag list to HandleRFIDTagsRead.
        /// </summary>
        private void MasterReader_OnRFIDTagsRead(MxeControl rfidControl, List<NorthernApex.RFID.ThingMagic.C1G2.RFIDTag> readTags)
        {
            if (this.InvokeRequired)
            { this.BeginInvoke(new MxeControl.RFIDTagsReadDelegate(this.MasterReader_OnRFIDTagsRead), new object[] { rfidControl, readTags }); return; }

            this.HandleRFIDTagsRead(readTags);
        }

        /// <summary>
        /// Only a read of exactly one tag is accepted: several tags show TOO MANY TAGS and keep
        /// reading, and an empty list is ignored without touching the display.
        /// </summary>
        private void HandleRFIDTagsRead(List<NorthernApex.RFID.ThingMagic.C1G2.RFIDTag> tags)
        {
            if (tags.Count > 1)
            {
                this.lb_ResultMsg.Text = "TOO MANY TAGS";
                return;
            }
            else if (tags.Count == 0)
            {
                return;
            }

            this.lb_ResultMsg.Text = null;
            this.lb_ResultMsg.Refresh();

            // With one tag found, reading stops and the flashing timer is disabled before the tag
            // is shown, so the display stays on this tag.
            this.mxeControl.StopReadTagWithWait(100);
            this.rfidTimer.Enabled = false;
            this.currentRFIDTag = tags[0];

            // The first label shows the EPC and tag data as hex, separated by two spaces, even
            // when decoding below fails.
            this.lb_TagEPC.Text = this.currentRFIDTag.EPCHexString + "  " + this.currentRFIDTag.TagDataHexString;

            try
            {
                // The full EPC hex is decoded into warehouse, aisle and bay; a conversion
                // exception is shown as INVALID TAG and the data label is left as it was.
                BayTag96 bTag96 = BayTag96.TryConvertTagHexToBayTag96(this.currentRFIDTag.FullEPCHexString);
                this.lb_TagData.Text = $"Wrhse: {bTag96.Warehouse}, Aisle: {bTag96.Aisle}, Bay: {bTag96.Bay}";
            }
            catch (Exception)
            {
                SetupLabel(this.lb_ResultMsg, "INVALID TAG", Color.White, Color.Red);
            }
        }

        private void MasterReader_OnTagWriteResponse(object sender, WriteTagRecord tagRec)
        {
            if (this.InvokeRequired)
            { this.BeginInvoke(new MxeControl.TagWriteResponseDelegate(this.MasterReader_OnTagWriteResponse), new object[] { sender, tagRec }); return; }

            // Write results map to three displays: success in green, a reported error text in red,
            // or, with no error text, the status name in default colors.
            if (tagRec.IsSuccess)
            { SetupLabel(this.lb_ResultMsg, "SUCCESS", Color.White, Color.Green); }
            else if (!string.IsNullOrEmpty(tagRec.LastError))
            { SetupLabel(this.lb_ResultMsg, tagRec.LastError, Color.White, Color.Red); }
            else
            { SetupLabel(this.lb_ResultMsg, tagRec.Status.ToString(), System.Windows.Forms.Control.DefaultForeColor, System.Windows.Forms.Control.DefaultBackColor); }
        }
        #endregion

        #region rfid control event handlers
        /// <summary>
        /// Rfid process timeout event handler.
        /// </summary>
        /// <param name="rfidControl">MxeControl object</param>
        private void MasterReader_OnRFIDProcessTimeout(MxeControl rfidControl)
        {
            if (this.InvokeRequired)
            { this.BeginInvoke(new MxeControl.RFIDProcessTimeoutDelegate(this.MasterReader_OnRFIDProcessTimeout), new object[] { rfidControl }); return; }

            // Shows NO TAG and stops the flashing started by the Clear button.
            SetupLabel(this.lb_ResultMsg, "NO TAG", Color.White, Color.Red);
            this.rfidTimer.Enabled = false;
        }
        #endregion
        #region ui event handlers
        private void bt_Menu_Click(object sender, EventArgs e)
        {
            // Opens the menu from the button's top-left corner, drawn upward to the right.
            this.ctxt_MainMenu_StrD.Show(this.bt_Menu.PointToScreen(new Point(0, 0)), ToolStripDropDownDirection.AboveRight);
        }

        private void mnuStrD_Exit_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Options event handler
        /// </summary>
        /// <param name="sender">Calling object</param>
        /// <param name="e">Event Arguments</param>
        private void mnuStrD_Options_Click(object sender, EventArgs e)
        {
            // The entered password is checked against InstalledResourceCode; a cancelled or wrong
            // entry returns without opening the dialog.
            bool allowEdit = this.ValidatePassword(App.Configuration.InstalledResourceCode);

            if (!allowEdit) { return; }

            // The reader control is passed by reference, so the dialog gets this form's field
            // itself, not a copy of the reference.
            using (frmOptions optionsForm = new frmOptions(!allowEdit, ref this.mxeControl))
            {
                // Save the configuration settings prior to the form being loaded
                double txPower_dBm = App.Configuration.TxPower_dBm;
                // Values read before ShowDialog; transmit power and the clear-screen seconds are
                // compared afterwards to see what the dialog changed.
                string rfidSerialNumber = App.Configuration.RFIDSerialNumber;
                string coreEndpointName = App.Configuration.CoreEndpointName;
                string coreUri = App.Configuration.CoreRemoteUri;
                double writeSuccessScreenClear_Seconds = App.Configuration.WriteSuccessScreenClear_Seconds;

                optionsForm.ShowDialog();

                // we want to stop the reader if the serial number changes or the reader is not ready
                if (this.mxeControl.IsRunning)
                {
                    // A running reader is stopped if it lost its connection or the configured
                    // serial number changed; one that is connected with the same serial number
                    // keeps running.
                    if (!RFIDReady || mxeControl.SerialNumber != App.Configuration.RFIDSerialNumber) { mxeControl.ShutdownWithWait(10000); }
                }

                // Covers both a reader just stopped above and one that was not running, starting
                // it with the configured serial number.
                if (!this.mxeControl.IsRunning)
                {
                    this.mxeControl.SerialNumber = App.Configuration.RFIDSerialNumber;
                    this.mxeControl.Start();
                }

                // Transmit power is pushed to the reader only when the dialog changed it.
                if (txPower_dBm != App.Configuration.TxPower_dBm) { this.mxeControl.TxPower = App.Configuration.TxPower_dBm; }

                //Update the rfidtimer interval if the app config value changed.
                if(writeSuccessScreenClear_Seconds != App.Configuration.WriteSuccessScreenClear_Seconds)
                { this.rfidTimer.Interval = (int)(App.Configuration.WriteSuccessScreenClear_Seconds * 1000); }
            }
        }

        /// <summary>
        /// Flashes the reader status while a tag read is in progress
        /// </summary>
        /// <param name="sender">Calling object</param>
        /// <param name="e">Event Arguments</param>
        private void rfidTimer_Tick(object sender, EventArgs e)
        {
            // Toggles between LimeGreen and Green on each tick; any other color, such as red for a
            // disconnected reader, becomes LimeGreen.
            if (this.lb_expl_SerialNumber.BackColor == Color.LimeGreen)
            {
                this.lb_expl_SerialNumber.BackColor = Color.Green;
                return;
            }

            this.lb_expl_SerialNumber.BackColor = Color.LimeGreen;
        }
        #endregion
        #region private methods
        /// <summary>
        /// Shared helper that sets a label's text and both colors in one call, used for every
        /// result message.
        /// </summary>
        private void SetupLabel(Label label, string text, Color foreColor, Color backColor)
        {
            label.Text = text;
            label.ForeColor = foreColor;
            label.BackColor = backColor;
        }

        /// <summary>
        /// Sets the logging level by reading the application configuration.
        /// </summary>
        public void SetLoggingLevel()
        {
            // clear all loggers from the app logger
            AppLogger.Clear();

            // Error is the default level, raised to Trace when verbose logging is enabled.
            LogLevel appLevel = LogLevel.Error;

            // Set the app log level
            if (App.Configuration.VerboseLoggingEnabled) { appLevel = LogLevel.Trace; }

            // Loggers are cleared before exactly one file logger is added, so calling this again
            // does not add a second logger.
            AppLogger.Add(new FileLogger(appLevel));
        }

        /// <summary>
        /// Without a reader control the label shows Not Set on red; otherwise it shows the
        /// control's serial number, black on LimeGreen when connected or white on red when not.
        /// </summary>
        private void RefreshUI()
        {
            var isConnected = false;
            var serialNumber = "Not Set";

            if (this.mxeControl != null)
            {
                isConnected = this.RFIDReady;
                serialNumber = this.mxeControl.SerialNumber;
            }

            lb_expl_SerialNumber.Text = "Serial Number: " + serialNumber;
            lb_expl_SerialNumber.ForeColor = (isConnected) ? Color.Black : Color.White;
            lb_expl_SerialNumber.BackColor = (isConnected) ? Color.LimeGreen : Color.Red;

        }

        /// <summary>
        /// Checks the password a user supplies in comparison to the one encrypted in the Settings table.
        /// Only true if a user enters the correct password and is given access to potentially modify a
        /// sensitive setting
        /// </summary>
        /// <param name="encryptedPassword">The encrypted password found in the Settings table</param>
        /// <returns>True if the password has been validated</returns>
        private bool ValidatePassword(string encryptedPassword)
        {
            // Stays false when the dialog is closed without OK, and in that case no warning is
            // shown.
            bool validated = false;

            using (frmEnterPassword frmPassword = new frmEnterPassword())
            {
                if (frmPassword.ShowDialog() == DialogResult.OK)
                {
                    // Validate Installed Resource Code
                    if (Security.EncryptStringSHA256(frmPassword.Password) == encryptedPassword)
                    { validated = true; }
                    else { MessageBox.Show("Invalid Password", "RenleTro Global", MessageBoxButtons.OK, MessageBoxIcon.Warning); }
                }
            }
            return validated;
        }

        private void bt_ClearScreen_Click(object sender, EventArgs e)
        {
            // The result message is reset to default colors whether or not the reader is
            // connected.
            SetupLabel(this.lb_ResultMsg, "", System.Windows.Forms.Control.DefaultForeColor, System.Windows.Forms.Control.DefaultBackColor);

            if (this.mxeControl.IsConnected)
            {
                // clear prior tag info
                this.lb_TagEPC.Text = "";
                this.lb_TagData.Text = "";

                // Tag labels are cleared and a read is started with a 7000 value; the result
                // arrives through RFIDTagsRead or RFIDProcessTimeout.
                this.mxeControl.StartReadTag(7000);
                // The timer now flashes every 500 ms while the read runs, replacing the interval
                // OnLoad or Options set.
                this.rfidTimer.Interval = 500;
                this.rfidTimer.Enabled = true;
            }
        }

        private void bt_InitTag_Click(object sender, EventArgs e)
        {
            // A press does nothing while the reader is not connected.
            if (this.mxeControl.IsConnected)
            {
                SetupLabel(this.lb_ResultMsg, "", System.Windows.Forms.Control.DefaultForeColor, System.Windows.Forms.Control.DefaultBackColor);

                // Each Init starts with no tag known to the write, so every press is reported anew.
                this.mxeControl.ClearWriteTagBuffer();
                // Write timeout seconds become milliseconds, e.g. 5 s gives 5000; the outcome
                // arrives through TagWriteResponse.
                this.mxeControl.StartWriteTag((int)(App.Configuration.RFIDWriteTimeout_Seconds * 1000), this.initBayTag);
            }
        }
        #endregion
        #region dispose of components
        /// <summary>
        /// Form cleanup routine.
        /// </summary>
        /// <param name="disposing">True when managed resources should be released.</param>
        protected override void Dispose(bool disposing)
        {
            // components owns rfidTimer and the context menu, so disposing it releases both.
            if (disposing && this.components != null) { this.components.Dispose(); }
            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Builds the layout: a top logo panel, a tab control with one page holding the tag labels
        /// and the Clear and Init buttons, a three-column status bar, a version label, and a Menu
        /// button that opens the Options/Exit context menu.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmMain));
            this.pn_Top = new System.Windows.Forms.Panel();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pb_LogoRenleTro = new System.Windows.Forms.PictureBox();
            this.c_TabControl = new System.Windows.Forms.TabControl();
            this.t_BayTagInit = new System.Windows.Forms.TabPage();
            this.lb_TagData = new System.Windows.Forms.Label();
            this.lb_TagEPC = new System.Windows.Forms.Label();
            this.lb_ResultMsg = new System.Windows.Forms.Label();
            this.bt_ClearScreen = new System.Windows.Forms.Button();
            this.bt_InitTag = new System.Windows.Forms.Button();
            this.tl_StatusBar = new System.Windows.Forms.TableLayoutPanel();
            this.lb_RFIDSerialNumber = new System.Windows.Forms.Label();
            this.lb_expl_SerialNumber = new System.Windows.Forms.Label();
            this.lb_expl_CoreURI = new System.Windows.Forms.Label();
            this.lb_Version = new System.Windows.Forms.Label();
            this.rfidTimer = new System.Windows.Forms.Timer(this.components);
            this.ctxt_MainMenu_StrD = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuStrD_Options = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuStrD_Sep1 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuStrD_Exit = new System.Windows.Forms.ToolStripMenuItem();
            this.bt_Menu = new System.Windows.Forms.Button();
            this.pn_Top.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pb_LogoRenleTro)).BeginInit();
            this.c_TabControl.SuspendLayout();
            this.t_BayTagInit.SuspendLayout();
            this.tl_StatusBar.SuspendLayout();
            this.ctxt_MainMenu_StrD.SuspendLayout();
            this.SuspendLayout();
            // 
            // pn_Top
            // 
            this.pn_Top.Controls.Add(this.pictureBox2);
            this.pn_Top.Controls.Add(this.pb_LogoRenleTro);
            this.pn_Top.Dock = System.Windows.Forms.DockStyle.Top;
            this.pn_Top.Location = new System.Drawing.Point(0, 0);
            this.pn_Top.Name = "pn_Top";
            this.pn_Top.Size = new System.Drawing.Size(1014, 100);
            this.pn_Top.TabIndex = 0;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox2.Image")));
            this.pictureBox2.Location = new System.Drawing.Point(12, 12);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(335, 56);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 2;
            this.pictureBox2.TabStop = false;
            // 
            // pb_LogoRenleTro
            // 
            this.pb_LogoRenleTro.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pb_LogoRenleTro.Image = global::RenroVo.Pridanor.TagVerify.Properties.Resources._CURRENT___RenleTro_Logo;
            this.pb_LogoRenleTro.Location = new System.Drawing.Point(777, 12);
            this.pb_LogoRenleTro.Name = "pb_LogoRenleTro";
            this.pb_LogoRenleTro.Size = new System.Drawing.Size(225, 83);
            this.pb_LogoRenleTro.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pb_LogoRenleTro.TabIndex = 1;
            this.pb_LogoRenleTro.TabStop = false;
            // 
            // c_TabControl
            // 
            this.c_TabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.c_TabControl.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.c_TabControl.Controls.Add(this.t_BayTagInit);
            this.c_TabControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.c_TabControl.ItemSize = new System.Drawing.Size(60, 18);
            this.c_TabControl.Location = new System.Drawing.Point(0, 100);
            this.c_TabControl.Name = "c_TabControl";
            this.c_TabControl.SelectedIndex = 0;
            this.c_TabControl.Size = new System.Drawing.Size(1014, 434);
            this.c_TabControl.TabIndex = 1;
            this.c_TabControl.TabStop = false;
            // 
            // t_BayTagInit
            // 
            this.t_BayTagInit.Controls.Add(this.lb_TagData);
            this.t_BayTagInit.Controls.Add(this.lb_TagEPC);
            this.t_BayTagInit.Controls.Add(this.lb_ResultMsg);
            this.t_BayTagInit.Controls.Add(this.bt_ClearScreen);
            this.t_BayTagInit.Controls.Add(this.bt_InitTag);
            this.t_BayTagInit.Location = new System.Drawing.Point(4, 22);
            this.t_BayTagInit.Name = "t_BayTagInit";
            this.t_BayTagInit.Padding = new System.Windows.Forms.Padding(3);
            this.t_BayTagInit.Size = new System.Drawing.Size(1006, 408);
            this.t_BayTagInit.TabIndex = 2;
            this.t_BayTagInit.Text = "Tag Init";
            this.t_BayTagInit.UseVisualStyleBackColor = true;
            // 
            // lb_TagData
            // 
            this.lb_TagData.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lb_TagData.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lb_TagData.Location = new System.Drawing.Point(0, 45);
            this.lb_TagData.Name = "lb_TagData";
            this.lb_TagData.Size = new System.Drawing.Size(1006, 37);
            this.lb_TagData.TabIndex = 70;
            this.lb_TagData.Text = "Status";
            this.lb_TagData.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lb_TagEPC
            // 
            this.lb_TagEPC.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lb_TagEPC.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lb_TagEPC.Location = new System.Drawing.Point(0, 3);
            this.lb_TagEPC.Name = "lb_TagEPC";
            this.lb_TagEPC.Size = new System.Drawing.Size(1000, 25);
            this.lb_TagEPC.TabIndex = 69;
            this.lb_TagEPC.Text = "Status";
            this.lb_TagEPC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lb_ResultMsg
            // 
            this.lb_ResultMsg.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lb_ResultMsg.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lb_ResultMsg.Location = new System.Drawing.Point(1, 118);
            this.lb_ResultMsg.Name = "lb_ResultMsg";
            this.lb_ResultMsg.Size = new System.Drawing.Size(1005, 162);
            this.lb_ResultMsg.TabIndex = 48;
            this.lb_ResultMsg.Text = "Status";
            this.lb_ResultMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // bt_ClearScreen
            // 
            this.bt_ClearScreen.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.bt_ClearScreen.Font = new System.Drawing.Font("Microsoft Sans Serif", 27.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.bt_ClearScreen.Location = new System.Drawing.Point(23, 325);
            this.bt_ClearScreen.Name = "bt_ClearScreen";
            this.bt_ClearScreen.Size = new System.Drawing.Size(230, 63);
            this.bt_ClearScreen.TabIndex = 50;
            this.bt_ClearScreen.Text = "Clear";
            this.bt_ClearScreen.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.bt_ClearScreen.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.bt_ClearScreen.UseVisualStyleBackColor = true;
            this.bt_ClearScreen.Click += new System.EventHandler(this.bt_ClearScreen_Click);
            // 
            // bt_InitTag
            // 
            this.bt_InitTag.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bt_InitTag.Font = new System.Drawing.Font("Microsoft Sans Serif", 27.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.bt_InitTag.Image = global::RenroVo.Pridanor.TagVerify.Properties.Resources.error;
            this.bt_InitTag.Location = new System.Drawing.Point(763, 325);
            this.bt_InitTag.Name = "bt_InitTag";
            this.bt_InitTag.Size = new System.Drawing.Size(235, 63);
            this.bt_InitTag.TabIndex = 49;
            this.bt_InitTag.Text = "Init";
            this.bt_InitTag.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.bt_InitTag.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.bt_InitTag.UseVisualStyleBackColor = true;
            this.bt_InitTag.Click += new System.EventHandler(this.bt_InitTag_Click);
            // 
            // tl_StatusBar
            // 
            this.tl_StatusBar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.tl_StatusBar.ColumnCount = 3;
            this.tl_StatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tl_StatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tl_StatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tl_StatusBar.Controls.Add(this.lb_RFIDSerialNumber, 2, 0);
            this.tl_StatusBar.Controls.Add(this.lb_expl_SerialNumber, 1, 0);
            this.tl_StatusBar.Controls.Add(this.lb_expl_CoreURI, 0, 0);
            this.tl_StatusBar.Location = new System.Drawing.Point(0, 582);
            this.tl_StatusBar.Name = "tl_StatusBar";
            this.tl_StatusBar.RowCount = 1;
            this.tl_StatusBar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tl_StatusBar.Size = new System.Drawing.Size(548, 37);
            this.tl_StatusBar.TabIndex = 49;
            // 
            // lb_RFIDSerialNumber
            // 
            this.lb_RFIDSerialNumber.AutoSize = true;
            this.lb_RFIDSerialNumber.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lb_RFIDSerialNumber.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lb_RFIDSerialNumber.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lb_RFIDSerialNumber.Location = new System.Drawing.Point(367, 0);
            this.lb_RFIDSerialNumber.Name = "lb_RFIDSerialNumber";
            this.lb_RFIDSerialNumber.Size = new System.Drawing.Size(178, 37);
            this.lb_RFIDSerialNumber.TabIndex = 2;
            this.lb_RFIDSerialNumber.Text = "RFID SN: NOT SET";
            this.lb_RFIDSerialNumber.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lb_RFIDSerialNumber.Visible = false;
            // 
            // lb_expl_SerialNumber
            // 
            this.lb_expl_SerialNumber.AutoSize = true;
            this.lb_expl_SerialNumber.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lb_expl_SerialNumber.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lb_expl_SerialNumber.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lb_expl_SerialNumber.Location = new System.Drawing.Point(185, 0);
            this.lb_expl_SerialNumber.Name = "lb_expl_SerialNumber";
            this.lb_expl_SerialNumber.Size = new System.Drawing.Size(176, 37);
            this.lb_expl_SerialNumber.TabIndex = 1;
            this.lb_expl_SerialNumber.Text = "Core URI: NOT SET";
            this.lb_expl_SerialNumber.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lb_expl_CoreURI
            // 
            this.lb_expl_CoreURI.AutoSize = true;
            this.lb_expl_CoreURI.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lb_expl_CoreURI.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lb_expl_CoreURI.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lb_expl_CoreURI.Location = new System.Drawing.Point(3, 0);
            this.lb_expl_CoreURI.Name = "lb_expl_CoreURI";
            this.lb_expl_CoreURI.Size = new System.Drawing.Size(176, 37);
            this.lb_expl_CoreURI.TabIndex = 0;
            this.lb_expl_CoreURI.Text = "Core URI: NOT SET";
            this.lb_expl_CoreURI.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lb_expl_CoreURI.Visible = false;
            // 
            // lb_Version
            // 
            this.lb_Version.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lb_Version.AutoSize = true;
            this.lb_Version.Location = new System.Drawing.Point(551, 605);
            this.lb_Version.Name = "lb_Version";
            this.lb_Version.Size = new System.Drawing.Size(60, 13);
            this.lb_Version.TabIndex = 50;
            this.lb_Version.Text = "Version: 0.0";
            // 
            // rfidTimer
            // 
            this.rfidTimer.Interval = 500;
            this.rfidTimer.Tick += new System.EventHandler(this.rfidTimer_Tick);
            // 
            // ctxt_MainMenu_StrD
            // 
            this.ctxt_MainMenu_StrD.Font = new System.Drawing.Font("Microsoft Sans Serif", 18F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ctxt_MainMenu_StrD.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuStrD_Options,
            this.mnuStrD_Sep1,
            this.mnuStrD_Exit});
            this.ctxt_MainMenu_StrD.Name = "ctxt_MainMenu_StrD";
            this.ctxt_MainMenu_StrD.Size = new System.Drawing.Size(167, 78);
            // 
            // mnuStrD_Options
            // 
            this.mnuStrD_Options.Name = "mnuStrD_Options";
            this.mnuStrD_Options.Size = new System.Drawing.Size(166, 34);
            this.mnuStrD_Options.Text = "Options";
            this.mnuStrD_Options.Click += new System.EventHandler(this.mnuStrD_Options_Click);
            // 
            // mnuStrD_Sep1
            // 
            this.mnuStrD_Sep1.Name = "mnuStrD_Sep1";
            this.mnuStrD_Sep1.Size = new System.Drawing.Size(163, 6);
            // 
            // mnuStrD_Exit
            // 
            this.mnuStrD_Exit.Name = "mnuStrD_Exit";
            this.mnuStrD_Exit.Size = new System.Drawing.Size(166, 34);
            this.mnuStrD_Exit.Text = "Exit";
            this.mnuStrD_Exit.Click += new System.EventHandler(this.mnuStrD_Exit_Click);
            // 
            // bt_Menu
            // 
            this.bt_Menu.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bt_Menu.BackColor = System.Drawing.Color.LightSteelBlue;
            this.bt_Menu.Font = new System.Drawing.Font("Microsoft Sans Serif", 20.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.bt_Menu.Image = global::RenroVo.Pridanor.TagVerify.Properties.Resources.navigate_up;
            this.bt_Menu.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.bt_Menu.Location = new System.Drawing.Point(838, 570);
            this.bt_Menu.Name = "bt_Menu";
            this.bt_Menu.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.bt_Menu.Size = new System.Drawing.Size(164, 44);
            this.bt_Menu.TabIndex = 51;
            this.bt_Menu.Text = "Menu";
            this.bt_Menu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.bt_Menu.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.bt_Menu.UseVisualStyleBackColor = false;
            this.bt_Menu.Click += new System.EventHandler(this.bt_Menu_Click);
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1014, 621);
            this.Controls.Add(this.bt_Menu);
            this.Controls.Add(this.lb_Version);
            this.Controls.Add(this.tl_StatusBar);
            this.Controls.Add(this.c_TabControl);
            this.Controls.Add(this.pn_Top);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(1030, 660);
            this.Name = "frmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Bay Tag Init";
            this.pn_Top.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pb_LogoRenleTro)).EndInit();
            this.c_TabControl.ResumeLayout(false);
            this.t_BayTagInit.ResumeLayout(false);
            this.tl_StatusBar.ResumeLayout(false);
            this.tl_StatusBar.PerformLayout();
            this.ctxt_MainMenu_StrD.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
