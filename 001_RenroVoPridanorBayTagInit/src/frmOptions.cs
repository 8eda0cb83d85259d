/*
 * Shows and edits the RFID reader settings in a dialog, with one group button per page on the left
 * and a tab control whose tab strip is collapsed, so pages change only through code. Buttons and
 * pages are paired by name: "btnX" goes with "TabX", and SetTabPage sets the header from the
 * matching button. On load it lists attached reader serial numbers and registers the input fields
 * with a FormValidator, seeded from Configuration. OK runs ValidateOptions, then SaveOptions, and
 * persists with Configuration.Write. A resource code change on the Security page is written at
 * once.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using NorthernApex.Windows.Forms;
using static RenroVo.Pridanor.TagVerify.App;
using NorthernApex.FTDI;
using NorthernApex.Utility;

namespace RenroVo.Pridanor.BayTagInit
{
	public class frmOptions : Form
	{
		// USB vendor/product id of the supported reader
		private const uint ReaderDeviceId = 0x0403A629;

		/// <summary>
		/// The page last shown through SetTabPage. A request for the same page again is ignored, so
		/// resetting this to null forces the next call to update the header.
		/// </summary>
		private TabPage mCurrentTabPage;
		/// <summary>
		/// When null, Tx power falls back to fixed bounds and the self-signed certificate option is
		/// hidden.
		/// </summary>
		private MxeControl mMxeCtrl;
		/// <summary>
		/// When true, OnLoad disables every tab page. The group buttons and OK/Cancel stay usable.
		/// </summary>
		private bool mViewOnly;
		/// <summary>
		/// Created in OnLoad, so SetupValidation and ValidateOptions depend on the form having
		/// loaded first.
		/// </summary>
		private FormValidator mValidator;
		private System.ComponentModel.IContainer components;

		internal TableLayoutPanel TableLayoutPanel1;
		internal Button SecurityButton;
		internal Button CentralButton;
		internal Button GeneralButton;
		internal TabControl TabControl1;
		internal TabPage TabGeneral;
		internal Label Label11;
		internal TextBox txtWriteSuccessScreenClear;
		internal Label Label10;
		internal TextBox txtRFIDWriteTimeout;
		internal Label Label8;
		internal TextBox txtName;
		internal TabPage TabCentral;
		internal CheckBox chkAcceptSelfSignedCert;
		internal Label Label5;
		internal ComboBox cboSerialPort;
		internal GroupBox grpDebugging;
		internal CheckBox chkEnableRfidPortDebugOutput;
		internal CheckBox chkHideTLVDecodeLogging;
		internal CheckBox chkWriteRFIDDataToLog;
		internal CheckBox chkErrorMessageBox;
		internal Label Label9;
		internal TextBox txtRxPower;
		internal Label Label12;
		internal Label lblTxPower;
		internal TextBox txtTxPower;
		internal Label lblTxPowerUnits;
		internal Button btnD2WRepDelete;
		internal Label lblNewDownloadFile;
		internal Label lblDownloadFileInfo;
		internal TabPage TabSecurity;
		internal GroupBox grpResourceCode;
		internal Label lblCurrentCode;
		internal Button btnChangeResourceCode;
		internal TextBox txtConfirmCode;
		internal Label lblConfirmCode;
		internal TextBox txtNewCode;
		internal Label lblNewCode;
		internal TextBox txtCurrentCode;
		internal GroupBox grpAdminCode;
		internal TextBox txtAdminCurrentCode;
		internal TextBox txtAdminNewCode;
		internal Label lblAdminCurrentCode;
		internal TextBox txtAdminConfirmCode;
		internal Label lblAdminConfirmCode;
		internal Button btnChangeAdminCode;
		internal Label lblAdminNewCode;
		internal TabPage TabAutoSender;
		internal Label lblAutoSenderFolder;
		internal TextBox txtAutoSenderFolder;
		internal Button btnManageAutoSender;
		internal TabPage TabQuickAccess;
		internal CheckBox chkUseConfigurationItems;
		internal Label lblDownloadFile;
		internal TextBox txtDownloadFile;
		internal Label lblDeviceSensor;
		internal TextBox txtDeviceSensor;
		internal Label lblLinkPayload;
		internal TextBox txtLinkPayload;
		internal Label lblIncident;
		internal TextBox txtIncident;
		internal Button btnWriteTesting;
		internal Label lblHeader;
		internal Label lblSeparator;
		internal Button btnOK;
		internal Button btnCancel;
		internal Label Label18;
		internal TextBox txtCoreRemoteUri;

		/// <summary>
		/// Only the current reference is stored, so a later reassignment of the caller's variable
		/// is not seen here.
		/// </summary>
		public frmOptions(bool ViewOnly, ref MxeControl MxeCtrl)
		{
			InitializeComponent();
			mViewOnly = ViewOnly;
			mMxeCtrl = MxeCtrl;
			btnD2WRepDelete.Visible = false;
			// Debugging only Labels
			lblNewDownloadFile.Text = null;
			lblDownloadFileInfo.Text = null;
		}

		protected override void OnLoad(EventArgs e)
		{
			// base.OnLoad raises the Load event, so in design mode neither Load handlers nor any
			// of this setup run.
			if (!DesignMode)
			{
				base.OnLoad(e);
				// Enable/disable groups
				foreach (TabPage pTabPage in TabControl1.TabPages)
					pTabPage.Enabled = !mViewOnly;
				// Cleared so that selecting General counts as a change and sets the header.
				mCurrentTabPage = null;
				// SelectGroupButton already shows the tab, so the next call finds the same page
				// and changes nothing.
				SelectGroupButton(GeneralButton);
				ShowTabForButton(GeneralButton);

				// Get the list of serial numbers and add to the list
				this.cboSerialPort.Items.Clear();
				List<FTDI.DeviceInfo> pDevices = null;
				FTDI.StatusCode pStatus = default(FTDI.StatusCode);
				// If GetDeviceList returns false, the combo stays empty.
				if (FTDIUSBPort.GetDeviceList(ref pDevices, ref pStatus))
				{
					foreach (var pDevice in pDevices)
					{
						// Each match is added and selected, so the last match is selected until
						// SetupValidation picks the configured serial.
						if (pDevice.ID == ReaderDeviceId)
							// Add it to the list
							this.cboSerialPort.SelectedIndex = this.cboSerialPort.Items.Add(pDevice.SerialNumber);
					}
				}

				// Create the validator
				mValidator = new FormValidator();
				// Controls inside a group box have a GroupBox as parent, so the cast gives null
				// and SetTabPage leaves the page alone.
				mValidator.MovingFocusToControl += Validator_MovingFocusToControl;

				// Setup all the input fields
				SetupValidation();
			}
		}

		private void btnChangeResourceCode_Click(object sender, EventArgs e)
		{
			// The setting holds the code's SHA-256, as the password prompt compares it, so the typed
			// codes are hashed. The new code is saved at once through Configuration.Write, whether or
			// not the dialog later closes with OK.
			if (Configuration.InstalledResourceCode == Security.EncryptStringSHA256(this.txtCurrentCode.Text))
			{
				// Two empty boxes match, so an empty new code is accepted and its hash stored.
				if (this.txtNewCode.Text == this.txtConfirmCode.Text)
				{
					Configuration.InstalledResourceCode = Security.EncryptStringSHA256(this.txtNewCode.Text);
					Configuration.Write();
					// Cleared only on success. On a mismatch or a wrong current code the typed
					// text stays for correction.
					this.txtCurrentCode.Text = null;
					this.txtNewCode.Text = null;
					this.txtConfirmCode.Text = null;
					return;
				}
				BigMessageBox.Show("The new code and its confirmation do not match", "Security", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			BigMessageBox.Show("The current code is not correct", "Security", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// On failure DialogResult stays unset, so the modal dialog remains open.
			if (ValidateOptions())
			{
				SaveOptions();
				DialogResult = DialogResult.OK;
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		public void Validator_MovingFocusToControl(Control Ctrl)
		{
			SetTabPage(Ctrl.Parent as TabPage, null);
		}

		/// <summary>
		/// The Configuration values passed in seed the fields. The two numbers after each value are
		/// the bounds the field is checked against, for example 3 and 20 for the write timeout.
		/// </summary>
		private void SetupValidation()
		{
			if (DesignMode)
				return;

			// General Tab
			mValidator.AddNotBlank(this.txtName, Configuration.CoreEndpointName);
			mValidator.AddUri(this.txtCoreRemoteUri, Configuration.CoreRemoteUri, true);
			mValidator.AddDouble(this.txtRFIDWriteTimeout, Configuration.RFIDWriteTimeout_Seconds, 3d, 20d, 21, false, false);
			mValidator.AddDouble(this.txtWriteSuccessScreenClear, Configuration.WriteSuccessScreenClear_Seconds, 1d, 10d, 21, false, false);

			// Central Tab
			this.cboSerialPort.SelectedIndex = this.cboSerialPort.FindString(Configuration.RFIDSerialNumber);
			// Without a reader control the Tx power bounds are fixed at 5 and 30, and the method
			// returns before the control-based bounds below.
			if (mMxeCtrl == null)
			{
				mValidator.AddDouble(this.txtTxPower, Configuration.TxPower_dBm, 5d, 30d, 5, false, false);
				this.chkAcceptSelfSignedCert.Checked = false;
				this.chkAcceptSelfSignedCert.Visible = false;
				return;
			}
			mValidator.AddDouble(this.txtTxPower, Configuration.TxPower_dBm, mMxeCtrl.MinTxPower_dBm, mMxeCtrl.MaxTxPower_dBm, 5, false, false);
		}

		/// <summary>
		/// Checks fields in a fixed order and stops at the first invalid one. It selects that
		/// field's page by name, which bypasses SetTabPage, so lblHeader and mCurrentTabPage keep
		/// the previous page.
		/// </summary>
		private bool ValidateOptions()
		{
			if (DesignMode)
				return true;

			if (!mValidator.IsControlValid(this.txtName))
			{
				BigMessageBox.Show("Invalid Name field data", "RFID Core Settings", MessageBoxButtons.OK, MessageBoxIcon.Error);
				this.TabControl1.SelectedTab = this.TabControl1.TabPages["TabGeneral"];
				this.txtName.Select();
				return false;
			}
			if (!mValidator.IsControlValid(this.txtCoreRemoteUri))
			{
				// Display the error message
				BigMessageBox.Show("Invalid Central field data", "RFID Core Settings", MessageBoxButtons.OK, MessageBoxIcon.Error);
				// make sure the error tab is selected
				this.TabControl1.SelectedTab = this.TabControl1.TabPages["TabGeneral"];
				this.txtCoreRemoteUri.Select();
				return false;
			}
			if (!mValidator.IsControlValid(this.txtRFIDWriteTimeout))
			{
				// Display the error message
				BigMessageBox.Show("Invalid 'RFID write timeout' field data", "RFID Core Settings", MessageBoxButtons.OK, MessageBoxIcon.Error);
				// make sure the error tab is selected
				this.TabControl1.SelectedTab = this.TabControl1.TabPages["TabGeneral"];
				this.txtRFIDWriteTimeout.Select();
				return false;
			}
			if (!mValidator.IsControlValid(this.txtWriteSuccessScreenClear))
			{
				// Display the error message
				BigMessageBox.Show("Invalid 'Clear success screen' field data", "RFID Core Settings", MessageBoxButtons.OK, MessageBoxIcon.Error);
				// make sure the error tab is selected
				this.TabControl1.SelectedTab = this.TabControl1.TabPages["TabGeneral"];
				this.txtWriteSuccessScreenClear.Select();
				return false;
			}
			// Tx power is the only checked field on the Central page.
			if (!mValidator.IsControlValid(this.txtTxPower))
			{
				// Display the error message
				BigMessageBox.Show("Invalid 'Tx Power' field data", "RFID Core Settings", MessageBoxButtons.OK, MessageBoxIcon.Error);
				// make sure the error tab is selected
				this.TabControl1.SelectedTab = this.TabControl1.TabPages["TabCentral"];
				this.txtTxPower.Select();
				return false;
			}
			return true;
		}

		private void SaveOptions()
		{
			// Save the general data
			Configuration.CoreEndpointName = this.txtName.Text;
			Configuration.CoreRemoteUri = this.txtCoreRemoteUri.Text;
			Configuration.RFIDWriteTimeout_Seconds = Convert.ToDouble(this.txtRFIDWriteTimeout.Text);
			Configuration.WriteSuccessScreenClear_Seconds = Convert.ToDouble(this.txtWriteSuccessScreenClear.Text);

			// Save the reader data
			Configuration.RFIDSerialNumber = this.cboSerialPort.Text;
			Configuration.TxPower_dBm = Convert.ToDouble(this.txtTxPower.Text);

			// Save all the settings
			Configuration.Write();
		}

		private void ShowTabForButton(Button pButton)
		{
			if (pButton == null)
				return;
			// Maps a button to its page by dropping the three-letter prefix: "btnCentral" gives
			// "Central", then "TabCentral". Names shorter than three characters would throw.
			TabPage pTabPage = FindControl(TabControl1, "Tab" + pButton.Name.Substring(3)) as TabPage;
			SetTabPage(pTabPage, pButton);
		}

		/// <summary>
		/// With no button given, it looks one up by name. Selecting TabGeneral sets the header to
		/// "General Settings". TabAutoSender has no "btnAutoSender", so the header becomes
		/// "Options".
		/// </summary>
		private void SetTabPage(TabPage pTabPage, Button pButton)
		{
			if (pTabPage == null)
				return;
			if (!pTabPage.Equals(mCurrentTabPage))
			{
				TabControl1.SelectedTab = pTabPage;
				mCurrentTabPage = pTabPage;
				if (pButton == null)
					pButton = FindGroupButton(TableLayoutPanel1, GetGroupButtonName(pTabPage));
				if (pButton != null)
				{
					lblHeader.Text = pButton.Text + " Settings";
					return;
				}
				lblHeader.Text = "Options";
			}
		}

		private Button FindGroupButton(TableLayoutPanel pPanel, string pName)
		{
			if (pPanel == null)
				return null;
			return FindControl(pPanel, pName) as Button;
		}

		/// <summary>
		/// Checks direct children first, then searches each child's subtree in turn, returning the
		/// first match or null.
		/// </summary>
		private Control FindControl(Control pParent, string pName)
		{
			foreach (Control pCtrl in pParent.Controls)
			{
				if (pCtrl.Name == pName)
					return pCtrl;
			}
			foreach (Control pCtrl in pParent.Controls)
			{
				Control pFound = FindControl(pCtrl, pName);
				if (pFound != null)
					return pFound;
			}
			return null;
		}

		private string GetGroupButtonName(TabPage pTabPage)
		{
			// The reverse of ShowTabForButton's mapping: "TabSecurity" gives "btnSecurity".
			return "btn" + pTabPage.Name.Substring(3);
		}

		private void GroupButton_Click(object sender, EventArgs e)
		{
			// A sender that is not a Button gives null, and SelectGroupButton then only resets the
			// colours.
			Button pButton = sender as Button;
			SelectGroupButton(pButton);
		}

		private void SelectGroupButton(Button pButton)
		{
			// Every child of the panel is cast to Button, so adding any other control type there
			// would throw InvalidCastException.
			foreach (Button pGroupButton in TableLayoutPanel1.Controls)
				pGroupButton.BackColor = SystemColors.Control;
			if (pButton != null)
			{
				pButton.BackColor = Color.LightGreen;
				ShowTabForButton(pButton);
			}
		}

		/// <summary>
		/// Keeps only the hours and minutes. Hours runs 0–23, so days are dropped too: 1.02:30:45
		/// becomes 02:30:00.
		/// </summary>
		private static TimeSpan SetTimeSpanToHourMinute(TimeSpan pTime)
		{
			return new TimeSpan(pTime.Hours, pTime.Minutes, 0);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		/// <summary>
		/// The Name values set here drive the button-to-page pairing and ValidateOptions' TabPages
		/// lookups, so renaming a button or page breaks navigation. The collapsed ItemSize with
		/// FlatButtons and Fixed size mode hides the tab strip.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmOptions));
			TableLayoutPanel1 = new TableLayoutPanel();
			SecurityButton = new Button();
			CentralButton = new Button();
			GeneralButton = new Button();
			TabControl1 = new TabControl();
			TabGeneral = new TabPage();
			Label11 = new Label();
			txtWriteSuccessScreenClear = new TextBox();
			Label10 = new Label();
			txtRFIDWriteTimeout = new TextBox();
			Label8 = new Label();
			txtName = new TextBox();
			TabCentral = new TabPage();
			chkAcceptSelfSignedCert = new CheckBox();
			Label5 = new Label();
			cboSerialPort = new ComboBox();
			grpDebugging = new GroupBox();
			chkEnableRfidPortDebugOutput = new CheckBox();
			chkHideTLVDecodeLogging = new CheckBox();
			chkWriteRFIDDataToLog = new CheckBox();
			chkErrorMessageBox = new CheckBox();
			Label9 = new Label();
			txtRxPower = new TextBox();
			Label12 = new Label();
			lblTxPower = new Label();
			txtTxPower = new TextBox();
			lblTxPowerUnits = new Label();
			btnD2WRepDelete = new Button();
			lblNewDownloadFile = new Label();
			lblDownloadFileInfo = new Label();
			TabSecurity = new TabPage();
			grpResourceCode = new GroupBox();
			lblCurrentCode = new Label();
			btnChangeResourceCode = new Button();
			txtConfirmCode = new TextBox();
			lblConfirmCode = new Label();
			txtNewCode = new TextBox();
			lblNewCode = new Label();
			txtCurrentCode = new TextBox();
			grpAdminCode = new GroupBox();
			txtAdminCurrentCode = new TextBox();
			txtAdminNewCode = new TextBox();
			lblAdminCurrentCode = new Label();
			txtAdminConfirmCode = new TextBox();
			lblAdminConfirmCode = new Label();
			btnChangeAdminCode = new Button();
			lblAdminNewCode = new Label();
			TabAutoSender = new TabPage();
			lblAutoSenderFolder = new Label();
			txtAutoSenderFolder = new TextBox();
			btnManageAutoSender = new Button();
			TabQuickAccess = new TabPage();
			chkUseConfigurationItems = new CheckBox();
			lblDownloadFile = new Label();
			txtDownloadFile = new TextBox();
			lblDeviceSensor = new Label();
			txtDeviceSensor = new TextBox();
			lblLinkPayload = new Label();
			txtLinkPayload = new TextBox();
			lblIncident = new Label();
			txtIncident = new TextBox();
			btnWriteTesting = new Button();
			lblHeader = new Label();
			lblSeparator = new Label();
			btnOK = new Button();
			btnCancel = new Button();
			txtCoreRemoteUri = new TextBox();
			Label18 = new Label();
			TableLayoutPanel1.SuspendLayout();
			TabControl1.SuspendLayout();
			TabGeneral.SuspendLayout();
			TabCentral.SuspendLayout();
			grpDebugging.SuspendLayout();
			TabSecurity.SuspendLayout();
			grpResourceCode.SuspendLayout();
			grpAdminCode.SuspendLayout();
			TabAutoSender.SuspendLayout();
			TabQuickAccess.SuspendLayout();
			this.SuspendLayout();
			// 
			// TableLayoutPanel1
			// 
			TableLayoutPanel1.ColumnCount = 1;
			TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100.0f));
			TableLayoutPanel1.Controls.Add(SecurityButton, 0, 4);
			TableLayoutPanel1.Controls.Add(CentralButton, 0, 1);
			TableLayoutPanel1.Controls.Add(GeneralButton, 0, 0);
			TableLayoutPanel1.Location = new Point(7, 12);
			TableLayoutPanel1.Name = "TableLayoutPanel1";
			TableLayoutPanel1.RowCount = 6;
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 16.66667f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 16.66667f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 16.66667f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 16.66667f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 16.66667f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 16.66667f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
			TableLayoutPanel1.Size = new Size(188, 300);
			TableLayoutPanel1.TabIndex = 5;
			// 
			// SecurityButton
			// 
			SecurityButton.Dock = DockStyle.Fill;
			SecurityButton.FlatStyle = FlatStyle.Flat;
			SecurityButton.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			SecurityButton.Location = new Point(3, 203);
			SecurityButton.Name = "btnSecurity";
			SecurityButton.Size = new Size(182, 44);
			SecurityButton.TabIndex = 3;
			SecurityButton.Text = "Security";
			SecurityButton.UseVisualStyleBackColor = true;
			SecurityButton.Click += GroupButton_Click;
			// 
			// CentralButton
			// 
			CentralButton.Dock = DockStyle.Fill;
			CentralButton.FlatStyle = FlatStyle.Flat;
			CentralButton.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			CentralButton.Location = new Point(3, 53);
			CentralButton.Name = "btnCentral";
			CentralButton.Size = new Size(182, 44);
			CentralButton.TabIndex = 1;
			CentralButton.Text = "Central";
			CentralButton.UseVisualStyleBackColor = true;
			CentralButton.Click += GroupButton_Click;
			// 
			// GeneralButton
			// 
			GeneralButton.Dock = DockStyle.Fill;
			GeneralButton.FlatStyle = FlatStyle.Flat;
			GeneralButton.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			GeneralButton.Location = new Point(3, 3);
			GeneralButton.Name = "btnGeneral";
			GeneralButton.Size = new Size(182, 44);
			GeneralButton.TabIndex = 0;
			GeneralButton.Text = "General";
			GeneralButton.UseVisualStyleBackColor = true;
			GeneralButton.Click += GroupButton_Click;
			// 
			// TabControl1
			// 
			TabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TabControl1.Appearance = TabAppearance.FlatButtons;
			TabControl1.Controls.Add(TabGeneral);
			TabControl1.Controls.Add(TabCentral);
			TabControl1.Controls.Add(TabSecurity);
			TabControl1.Controls.Add(TabAutoSender);
			TabControl1.Controls.Add(TabQuickAccess);
			TabControl1.ItemSize = new Size(0, 1);
			TabControl1.Location = new Point(197, 42);
			TabControl1.Name = "TabControl1";
			TabControl1.SelectedIndex = 0;
			TabControl1.Size = new Size(572, 368);
			TabControl1.SizeMode = TabSizeMode.Fixed;
			TabControl1.TabIndex = 10;
			TabControl1.TabStop = false;
			// 
			// TabGeneral
			// 
			TabGeneral.Controls.Add(Label18);
			TabGeneral.Controls.Add(txtCoreRemoteUri);
			TabGeneral.Controls.Add(Label11);
			TabGeneral.Controls.Add(txtWriteSuccessScreenClear);
			TabGeneral.Controls.Add(Label10);
			TabGeneral.Controls.Add(txtRFIDWriteTimeout);
			TabGeneral.Controls.Add(Label8);
			TabGeneral.Controls.Add(txtName);
			TabGeneral.Location = new Point(4, 5);
			TabGeneral.Name = "TabGeneral";
			TabGeneral.Padding = new Padding(3);
			TabGeneral.Size = new Size(564, 359);
			TabGeneral.TabIndex = 2;
			TabGeneral.Text = "General";
			TabGeneral.UseVisualStyleBackColor = true;
			// 
			// Label11
			// 
			Label11.AutoSize = true;
			Label11.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			Label11.Location = new Point(114, 229);
			Label11.Name = "Label11";
			Label11.Size = new Size(337, 24);
			Label11.TabIndex = 3;
			Label11.Text = "Clear success screen after (seconds)";
			// 
			// txtWriteSuccessScreenClear
			// 
			txtWriteSuccessScreenClear.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtWriteSuccessScreenClear.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtWriteSuccessScreenClear.Location = new Point(225, 256);
			txtWriteSuccessScreenClear.Name = "txtWriteSuccessScreenClear";
			txtWriteSuccessScreenClear.Size = new Size(115, 29);
			txtWriteSuccessScreenClear.TabIndex = 4;
			// 
			// Label10
			// 
			Label10.AutoSize = true;
			Label10.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			Label10.Location = new Point(149, 147);
			Label10.Name = "Label10";
			Label10.Size = new Size(266, 24);
			Label10.TabIndex = 1;
			Label10.Text = "RFID write timeout (seconds)";
			// 
			// txtRFIDWriteTimeout
			// 
			txtRFIDWriteTimeout.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtRFIDWriteTimeout.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtRFIDWriteTimeout.Location = new Point(225, 174);
			txtRFIDWriteTimeout.Name = "txtRFIDWriteTimeout";
			txtRFIDWriteTimeout.Size = new Size(115, 29);
			txtRFIDWriteTimeout.TabIndex = 2;
			// 
			// Label8
			// 
			Label8.AutoSize = true;
			Label8.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			Label8.Location = new Point(53, 19);
			Label8.Name = "Label8";
			Label8.Size = new Size(194, 24);
			Label8.TabIndex = 0;
			Label8.Text = "Core Name";
			// 
			// txtName
			// 
			txtName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtName.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtName.Location = new Point(253, 16);
			txtName.Name = "txtName";
			txtName.Size = new Size(258, 29);
			txtName.TabIndex = 0;
			// 
			// TabCentral
			// 
			TabCentral.Controls.Add(chkAcceptSelfSignedCert);
			TabCentral.Controls.Add(Label5);
			TabCentral.Controls.Add(cboSerialPort);
			TabCentral.Controls.Add(grpDebugging);
			TabCentral.Controls.Add(Label9);
			TabCentral.Controls.Add(txtRxPower);
			TabCentral.Controls.Add(Label12);
			TabCentral.Controls.Add(lblTxPower);
			TabCentral.Controls.Add(txtTxPower);
			TabCentral.Controls.Add(lblTxPowerUnits);
			TabCentral.Controls.Add(btnD2WRepDelete);
			TabCentral.Controls.Add(lblNewDownloadFile);
			TabCentral.Controls.Add(lblDownloadFileInfo);
			TabCentral.Location = new Point(4, 5);
			TabCentral.Name = "TabCentral";
			TabCentral.Padding = new Padding(3);
			TabCentral.Size = new Size(564, 359);
			TabCentral.TabIndex = 4;
			TabCentral.Text = "Central";
			TabCentral.UseVisualStyleBackColor = true;
			// 
			// chkAcceptSelfSignedCert
			// 
			chkAcceptSelfSignedCert.Appearance = Appearance.Button;
			chkAcceptSelfSignedCert.AutoSize = true;
			chkAcceptSelfSignedCert.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			chkAcceptSelfSignedCert.ImageAlign = ContentAlignment.MiddleLeft;
			chkAcceptSelfSignedCert.Location = new Point(374, 13);
			chkAcceptSelfSignedCert.Name = "chkAcceptSelfSignedCert";
			chkAcceptSelfSignedCert.Size = new Size(135, 34);
			chkAcceptSelfSignedCert.TabIndex = 85;
			chkAcceptSelfSignedCert.Text = "Accept Self Signed SSL Certificate";
			chkAcceptSelfSignedCert.TextImageRelation = TextImageRelation.ImageBeforeText;
			chkAcceptSelfSignedCert.UseVisualStyleBackColor = true;
			chkAcceptSelfSignedCert.Visible = false;
			// 
			// Label5
			// 
			Label5.AutoSize = true;
			Label5.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			Label5.Location = new Point(104, 20);
			Label5.Name = "Label5";
			Label5.Size = new Size(92, 24);
			Label5.TabIndex = 83;
			Label5.Text = "Select an RFID Verify Reader";
			// 
			// cboSerialPort
			// 
			cboSerialPort.DropDownStyle = ComboBoxStyle.DropDownList;
			cboSerialPort.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			cboSerialPort.FormattingEnabled = true;
			cboSerialPort.Location = new Point(202, 17);
			cboSerialPort.Name = "cboSerialPort";
			cboSerialPort.Size = new Size(155, 32);
			cboSerialPort.TabIndex = 84;
			// 
			// grpDebugging
			// 
			grpDebugging.Controls.Add(chkEnableRfidPortDebugOutput);
			grpDebugging.Controls.Add(chkHideTLVDecodeLogging);
			grpDebugging.Controls.Add(chkWriteRFIDDataToLog);
			grpDebugging.Controls.Add(chkErrorMessageBox);
			grpDebugging.Location = new Point(385, 90);
			grpDebugging.Name = "grpDebugging";
			grpDebugging.Size = new Size(146, 206);
			grpDebugging.TabIndex = 82;
			grpDebugging.TabStop = false;
			grpDebugging.Text = "Debugging";
			grpDebugging.Visible = false;
			// 
			// chkEnableRfidPortDebugOutput
			// 
			chkEnableRfidPortDebugOutput.Appearance = Appearance.Button;
			chkEnableRfidPortDebugOutput.AutoSize = true;
			chkEnableRfidPortDebugOutput.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			chkEnableRfidPortDebugOutput.Image = (Image)resources.GetObject("chkEnableRfidPortDebugOutput.Image");
			chkEnableRfidPortDebugOutput.ImageAlign = ContentAlignment.MiddleLeft;
			chkEnableRfidPortDebugOutput.Location = new Point(6, 163);
			chkEnableRfidPortDebugOutput.Name = "chkEnableRfidPortDebugOutput";
			chkEnableRfidPortDebugOutput.Size = new Size(138, 38);
			chkEnableRfidPortDebugOutput.TabIndex = 3;
			chkEnableRfidPortDebugOutput.Text = "Enable Port Output";
			chkEnableRfidPortDebugOutput.TextImageRelation = TextImageRelation.ImageBeforeText;
			chkEnableRfidPortDebugOutput.UseVisualStyleBackColor = true;
			// 
			// chkHideTLVDecodeLogging
			// 
			chkHideTLVDecodeLogging.Appearance = Appearance.Button;
			chkHideTLVDecodeLogging.AutoSize = true;
			chkHideTLVDecodeLogging.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			chkHideTLVDecodeLogging.Image = (Image)resources.GetObject("chkHideTLVDecodeLogging.Image");
			chkHideTLVDecodeLogging.ImageAlign = ContentAlignment.MiddleLeft;
			chkHideTLVDecodeLogging.Location = new Point(6, 115);
			chkHideTLVDecodeLogging.Name = "chkHideTLVDecodeLogging";
			chkHideTLVDecodeLogging.Size = new Size(138, 38);
			chkHideTLVDecodeLogging.TabIndex = 2;
			chkHideTLVDecodeLogging.Text = "Hide TLV Decode";
			chkHideTLVDecodeLogging.TextImageRelation = TextImageRelation.ImageBeforeText;
			chkHideTLVDecodeLogging.UseVisualStyleBackColor = true;
			// 
			// chkWriteRFIDDataToLog
			// 
			chkWriteRFIDDataToLog.Appearance = Appearance.Button;
			chkWriteRFIDDataToLog.AutoSize = true;
			chkWriteRFIDDataToLog.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			chkWriteRFIDDataToLog.Image = (Image)resources.GetObject("chkWriteRFIDDataToLog.Image");
			chkWriteRFIDDataToLog.ImageAlign = ContentAlignment.MiddleLeft;
			chkWriteRFIDDataToLog.Location = new Point(6, 67);
			chkWriteRFIDDataToLog.Name = "chkWriteRFIDDataToLog";
			chkWriteRFIDDataToLog.Size = new Size(138, 38);
			chkWriteRFIDDataToLog.TabIndex = 1;
			chkWriteRFIDDataToLog.Text = "Output to Logger";
			chkWriteRFIDDataToLog.TextImageRelation = TextImageRelation.ImageBeforeText;
			chkWriteRFIDDataToLog.UseVisualStyleBackColor = true;
			// 
			// chkErrorMessageBox
			// 
			chkErrorMessageBox.Appearance = Appearance.Button;
			chkErrorMessageBox.AutoSize = true;
			chkErrorMessageBox.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			chkErrorMessageBox.ImageAlign = ContentAlignment.MiddleLeft;
			chkErrorMessageBox.Location = new Point(6, 19);
			chkErrorMessageBox.Name = "chkErrorMessageBox";
			chkErrorMessageBox.Size = new Size(106, 34);
			chkErrorMessageBox.TabIndex = 0;
			chkErrorMessageBox.Text = "Always use MessageBox.Show for exceptions";
			chkErrorMessageBox.TextImageRelation = TextImageRelation.ImageBeforeText;
			chkErrorMessageBox.UseVisualStyleBackColor = true;
			// 
			// Label9
			// 
			Label9.AutoSize = true;
			Label9.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			Label9.Location = new Point(86, 106);
			Label9.Name = "Label9";
			Label9.Size = new Size(119, 24);
			Label9.TabIndex = 9;
			Label9.Text = "Read Power";
			Label9.Visible = false;
			// 
			// txtRxPower
			// 
			txtRxPower.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtRxPower.Location = new Point(211, 103);
			txtRxPower.Name = "txtRxPower";
			txtRxPower.Size = new Size(57, 29);
			txtRxPower.TabIndex = 7;
			txtRxPower.Visible = false;
			// 
			// Label12
			// 
			Label12.AutoSize = true;
			Label12.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			Label12.Location = new Point(274, 106);
			Label12.Name = "Label12";
			Label12.Size = new Size(49, 24);
			Label12.TabIndex = 10;
			Label12.Text = "dBm";
			Label12.Visible = false;
			// 
			// lblTxPower
			// 
			lblTxPower.AutoSize = true;
			lblTxPower.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblTxPower.Location = new Point(136, 71);
			lblTxPower.Name = "lblTxPower";
			lblTxPower.Size = new Size(69, 24);
			lblTxPower.TabIndex = 2;
			lblTxPower.Text = "Tx Power";
			// 
			// txtTxPower
			// 
			txtTxPower.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtTxPower.Location = new Point(211, 68);
			txtTxPower.Name = "txtTxPower";
			txtTxPower.Size = new Size(57, 29);
			txtTxPower.TabIndex = 6;
			// 
			// lblTxPowerUnits
			// 
			lblTxPowerUnits.AutoSize = true;
			lblTxPowerUnits.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblTxPowerUnits.Location = new Point(274, 71);
			lblTxPowerUnits.Name = "lblTxPowerUnits";
			lblTxPowerUnits.Size = new Size(49, 24);
			lblTxPowerUnits.TabIndex = 7;
			lblTxPowerUnits.Text = "dBm";
			// 
			// btnD2WRepDelete
			// 
			btnD2WRepDelete.Location = new Point(105, 172);
			btnD2WRepDelete.Name = "btnD2WRepDelete";
			btnD2WRepDelete.Size = new Size(107, 23);
			btnD2WRepDelete.TabIndex = 4;
			btnD2WRepDelete.Text = "D2W Rep Delete";
			btnD2WRepDelete.UseVisualStyleBackColor = true;
			// 
			// lblNewDownloadFile
			// 
			lblNewDownloadFile.AutoSize = true;
			lblNewDownloadFile.Location = new Point(30, 208);
			lblNewDownloadFile.Name = "lblNewDownloadFile";
			lblNewDownloadFile.Size = new Size(55, 13);
			lblNewDownloadFile.TabIndex = 5;
			lblNewDownloadFile.Text = "New Download File";
			// 
			// lblDownloadFileInfo
			// 
			lblDownloadFileInfo.Location = new Point(30, 232);
			lblDownloadFileInfo.Name = "lblDownloadFileInfo";
			lblDownloadFileInfo.Size = new Size(327, 108);
			lblDownloadFileInfo.TabIndex = 6;
			lblDownloadFileInfo.Text = "Label17";
			// 
			// TabSecurity
			// 
			TabSecurity.Controls.Add(grpResourceCode);
			TabSecurity.Controls.Add(grpAdminCode);
			TabSecurity.Location = new Point(4, 5);
			TabSecurity.Name = "TabSecurity";
			TabSecurity.Padding = new Padding(3);
			TabSecurity.Size = new Size(564, 359);
			TabSecurity.TabIndex = 1;
			TabSecurity.Text = "Access Codes";
			TabSecurity.UseVisualStyleBackColor = true;
			// 
			// grpResourceCode
			// 
			grpResourceCode.Controls.Add(lblCurrentCode);
			grpResourceCode.Controls.Add(btnChangeResourceCode);
			grpResourceCode.Controls.Add(txtConfirmCode);
			grpResourceCode.Controls.Add(lblConfirmCode);
			grpResourceCode.Controls.Add(txtNewCode);
			grpResourceCode.Controls.Add(lblNewCode);
			grpResourceCode.Controls.Add(txtCurrentCode);
			grpResourceCode.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			grpResourceCode.Location = new Point(3, 3);
			grpResourceCode.Name = "grpResourceCode";
			grpResourceCode.Size = new Size(461, 173);
			grpResourceCode.TabIndex = 0;
			grpResourceCode.TabStop = false;
			grpResourceCode.Text = "Resource Access Code";
			// 
			// lblCurrentCode
			// 
			lblCurrentCode.AutoSize = true;
			lblCurrentCode.Font = new Font("Verdana", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblCurrentCode.Location = new Point(83, 28);
			lblCurrentCode.Name = "lblCurrentCode";
			lblCurrentCode.Size = new Size(139, 20);
			lblCurrentCode.TabIndex = 0;
			lblCurrentCode.Text = "Current code";
			// 
			// btnChangeResourceCode
			// 
			btnChangeResourceCode.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			btnChangeResourceCode.Location = new Point(228, 129);
			btnChangeResourceCode.Name = "btnChangeResourceCode";
			btnChangeResourceCode.Size = new Size(196, 37);
			btnChangeResourceCode.TabIndex = 0;
			btnChangeResourceCode.Text = "Change code";
			btnChangeResourceCode.Click += btnChangeResourceCode_Click;
			btnChangeResourceCode.UseVisualStyleBackColor = true;
			// 
			// txtConfirmCode
			// 
			txtConfirmCode.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtConfirmCode.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtConfirmCode.Location = new Point(228, 93);
			txtConfirmCode.Name = "txtConfirmCode";
			txtConfirmCode.PasswordChar = '●';
			txtConfirmCode.Size = new Size(218, 29);
			txtConfirmCode.TabIndex = 6;
			// 
			// lblConfirmCode
			// 
			lblConfirmCode.AutoSize = true;
			lblConfirmCode.Font = new Font("Verdana", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblConfirmCode.Location = new Point(38, 98);
			lblConfirmCode.Name = "lblConfirmCode";
			lblConfirmCode.RightToLeft = RightToLeft.No;
			lblConfirmCode.Size = new Size(184, 20);
			lblConfirmCode.TabIndex = 4;
			lblConfirmCode.Text = "Confirm new code";
			// 
			// txtNewCode
			// 
			txtNewCode.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtNewCode.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtNewCode.Location = new Point(228, 57);
			txtNewCode.Name = "txtNewCode";
			txtNewCode.PasswordChar = '●';
			txtNewCode.Size = new Size(218, 29);
			txtNewCode.TabIndex = 5;
			// 
			// lblNewCode
			// 
			lblNewCode.AutoSize = true;
			lblNewCode.Font = new Font("Verdana", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblNewCode.Location = new Point(105, 62);
			lblNewCode.Name = "lblNewCode";
			lblNewCode.Size = new Size(117, 20);
			lblNewCode.TabIndex = 2;
			lblNewCode.Text = "New code";
			// 
			// txtCurrentCode
			// 
			txtCurrentCode.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtCurrentCode.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtCurrentCode.Location = new Point(228, 23);
			txtCurrentCode.Name = "txtCurrentCode";
			txtCurrentCode.PasswordChar = '●';
			txtCurrentCode.Size = new Size(218, 29);
			txtCurrentCode.TabIndex = 4;
			// 
			// grpAdminCode
			// 
			grpAdminCode.Controls.Add(txtAdminCurrentCode);
			grpAdminCode.Controls.Add(txtAdminNewCode);
			grpAdminCode.Controls.Add(lblAdminCurrentCode);
			grpAdminCode.Controls.Add(txtAdminConfirmCode);
			grpAdminCode.Controls.Add(lblAdminConfirmCode);
			grpAdminCode.Controls.Add(btnChangeAdminCode);
			grpAdminCode.Controls.Add(lblAdminNewCode);
			grpAdminCode.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			grpAdminCode.Location = new Point(3, 182);
			grpAdminCode.Name = "grpAdminCode";
			grpAdminCode.Size = new Size(461, 178);
			grpAdminCode.TabIndex = 15;
			grpAdminCode.TabStop = false;
			grpAdminCode.Text = "Administrator Access Code";
			grpAdminCode.Visible = false;
			// 
			// txtAdminCurrentCode
			// 
			txtAdminCurrentCode.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtAdminCurrentCode.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtAdminCurrentCode.Location = new Point(225, 28);
			txtAdminCurrentCode.Name = "txtAdminCurrentCode";
			txtAdminCurrentCode.PasswordChar = '●';
			txtAdminCurrentCode.Size = new Size(218, 29);
			txtAdminCurrentCode.TabIndex = 0;
			// 
			// txtAdminNewCode
			// 
			txtAdminNewCode.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtAdminNewCode.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtAdminNewCode.Location = new Point(225, 62);
			txtAdminNewCode.Name = "txtAdminNewCode";
			txtAdminNewCode.PasswordChar = '●';
			txtAdminNewCode.Size = new Size(218, 29);
			txtAdminNewCode.TabIndex = 1;
			// 
			// lblAdminCurrentCode
			// 
			lblAdminCurrentCode.AutoSize = true;
			lblAdminCurrentCode.Font = new Font("Verdana", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblAdminCurrentCode.Location = new Point(80, 33);
			lblAdminCurrentCode.Name = "lblAdminCurrentCode";
			lblAdminCurrentCode.Size = new Size(139, 20);
			lblAdminCurrentCode.TabIndex = 7;
			lblAdminCurrentCode.Text = "Current code";
			// 
			// txtAdminConfirmCode
			// 
			txtAdminConfirmCode.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtAdminConfirmCode.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtAdminConfirmCode.Location = new Point(225, 98);
			txtAdminConfirmCode.Name = "txtAdminConfirmCode";
			txtAdminConfirmCode.PasswordChar = '●';
			txtAdminConfirmCode.Size = new Size(218, 29);
			txtAdminConfirmCode.TabIndex = 2;
			// 
			// lblAdminConfirmCode
			// 
			lblAdminConfirmCode.AutoSize = true;
			lblAdminConfirmCode.Font = new Font("Verdana", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblAdminConfirmCode.Location = new Point(35, 103);
			lblAdminConfirmCode.Name = "lblAdminConfirmCode";
			lblAdminConfirmCode.RightToLeft = RightToLeft.No;
			lblAdminConfirmCode.Size = new Size(184, 20);
			lblAdminConfirmCode.TabIndex = 11;
			lblAdminConfirmCode.Text = "Confirm new code";
			// 
			// btnChangeAdminCode
			// 
			btnChangeAdminCode.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			btnChangeAdminCode.Location = new Point(225, 134);
			btnChangeAdminCode.Name = "btnChangeAdminCode";
			btnChangeAdminCode.Size = new Size(196, 37);
			btnChangeAdminCode.TabIndex = 4;
			btnChangeAdminCode.Text = "Change code";
			btnChangeAdminCode.UseVisualStyleBackColor = true;
			// 
			// lblAdminNewCode
			// 
			lblAdminNewCode.AutoSize = true;
			lblAdminNewCode.Font = new Font("Verdana", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
			lblAdminNewCode.Location = new Point(102, 67);
			lblAdminNewCode.Name = "lblAdminNewCode";
			lblAdminNewCode.Size = new Size(117, 20);
			lblAdminNewCode.TabIndex = 9;
			lblAdminNewCode.Text = "New code";
			// 
			// TabAutoSender
			// 
			TabAutoSender.Controls.Add(lblAutoSenderFolder);
			TabAutoSender.Controls.Add(txtAutoSenderFolder);
			TabAutoSender.Controls.Add(btnManageAutoSender);
			TabAutoSender.Location = new Point(4, 5);
			TabAutoSender.Name = "TabAutoSender";
			TabAutoSender.Size = new Size(564, 359);
			TabAutoSender.TabIndex = 5;
			TabAutoSender.Text = "Auto Sender";
			TabAutoSender.UseVisualStyleBackColor = true;
			// 
			// lblAutoSenderFolder
			// 
			lblAutoSenderFolder.AutoSize = true;
			lblAutoSenderFolder.Location = new Point(12, 28);
			lblAutoSenderFolder.Name = "lblAutoSenderFolder";
			lblAutoSenderFolder.Size = new Size(207, 13);
			lblAutoSenderFolder.TabIndex = 0;
			lblAutoSenderFolder.Text = "Auto sender folder";
			// 
			// txtAutoSenderFolder
			// 
			txtAutoSenderFolder.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtAutoSenderFolder.Location = new Point(15, 47);
			txtAutoSenderFolder.Name = "txtAutoSenderFolder";
			txtAutoSenderFolder.Size = new Size(516, 22);
			txtAutoSenderFolder.TabIndex = 0;
			// 
			// btnManageAutoSender
			// 
			btnManageAutoSender.Location = new Point(15, 73);
			btnManageAutoSender.Name = "btnManageAutoSender";
			btnManageAutoSender.Size = new Size(148, 23);
			btnManageAutoSender.TabIndex = 1;
			btnManageAutoSender.Text = "Manage Auto Sender";
			btnManageAutoSender.UseVisualStyleBackColor = true;
			// 
			// TabQuickAccess
			// 
			TabQuickAccess.Controls.Add(chkUseConfigurationItems);
			TabQuickAccess.Controls.Add(lblDownloadFile);
			TabQuickAccess.Controls.Add(txtDownloadFile);
			TabQuickAccess.Controls.Add(lblDeviceSensor);
			TabQuickAccess.Controls.Add(txtDeviceSensor);
			TabQuickAccess.Controls.Add(lblLinkPayload);
			TabQuickAccess.Controls.Add(txtLinkPayload);
			TabQuickAccess.Controls.Add(lblIncident);
			TabQuickAccess.Controls.Add(txtIncident);
			TabQuickAccess.Controls.Add(btnWriteTesting);
			TabQuickAccess.Location = new Point(4, 5);
			TabQuickAccess.Name = "TabQuickAccess";
			TabQuickAccess.Size = new Size(564, 359);
			TabQuickAccess.TabIndex = 6;
			TabQuickAccess.Text = "quick_access_dev";
			TabQuickAccess.UseVisualStyleBackColor = true;
			// 
			// chkUseConfigurationItems
			// 
			chkUseConfigurationItems.AutoSize = true;
			chkUseConfigurationItems.Location = new Point(12, 18);
			chkUseConfigurationItems.Name = "chkUseConfigurationItems";
			chkUseConfigurationItems.Size = new Size(164, 17);
			chkUseConfigurationItems.TabIndex = 0;
			chkUseConfigurationItems.Text = "Use Configuration.Items";
			chkUseConfigurationItems.UseVisualStyleBackColor = true;
			// 
			// lblDownloadFile
			// 
			lblDownloadFile.AutoSize = true;
			lblDownloadFile.Location = new Point(28, 45);
			lblDownloadFile.Name = "lblDownloadFile";
			lblDownloadFile.Size = new Size(101, 13);
			lblDownloadFile.TabIndex = 1;
			lblDownloadFile.Text = "Enter Download File";
			// 
			// txtDownloadFile
			// 
			txtDownloadFile.Location = new Point(31, 63);
			txtDownloadFile.Name = "txtDownloadFile";
			txtDownloadFile.Size = new Size(316, 22);
			txtDownloadFile.TabIndex = 2;
			// 
			// lblDeviceSensor
			// 
			lblDeviceSensor.AutoSize = true;
			lblDeviceSensor.Location = new Point(28, 89);
			lblDeviceSensor.Name = "lblDeviceSensor";
			lblDeviceSensor.Size = new Size(80, 13);
			lblDeviceSensor.TabIndex = 3;
			lblDeviceSensor.Text = "Device/Sensor";
			// 
			// txtDeviceSensor
			// 
			txtDeviceSensor.Location = new Point(31, 107);
			txtDeviceSensor.Name = "txtDeviceSensor";
			txtDeviceSensor.Size = new Size(316, 22);
			txtDeviceSensor.TabIndex = 4;
			// 
			// lblLinkPayload
			// 
			lblLinkPayload.AutoSize = true;
			lblLinkPayload.Location = new Point(28, 133);
			lblLinkPayload.Name = "lblLinkPayload";
			lblLinkPayload.Size = new Size(66, 13);
			lblLinkPayload.TabIndex = 5;
			lblLinkPayload.Text = "Link Payload";
			// 
			// txtLinkPayload
			// 
			txtLinkPayload.Location = new Point(31, 151);
			txtLinkPayload.Name = "txtLinkPayload";
			txtLinkPayload.Size = new Size(316, 22);
			txtLinkPayload.TabIndex = 6;
			// 
			// lblIncident
			// 
			lblIncident.AutoSize = true;
			lblIncident.Location = new Point(28, 177);
			lblIncident.Name = "lblIncident";
			lblIncident.Size = new Size(48, 13);
			lblIncident.TabIndex = 7;
			lblIncident.Text = "Incident";
			// 
			// txtIncident
			// 
			txtIncident.Location = new Point(31, 195);
			txtIncident.Name = "txtIncident";
			txtIncident.Size = new Size(316, 22);
			txtIncident.TabIndex = 8;
			// 
			// btnWriteTesting
			// 
			btnWriteTesting.Location = new Point(31, 230);
			btnWriteTesting.Name = "btnWriteTesting";
			btnWriteTesting.Size = new Size(107, 23);
			btnWriteTesting.TabIndex = 9;
			btnWriteTesting.Text = "Write Testing";
			btnWriteTesting.TextAlign = ContentAlignment.MiddleLeft;
			btnWriteTesting.UseVisualStyleBackColor = true;
			// 
			// lblHeader
			// 
			lblHeader.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			lblHeader.BackColor = SystemColors.GradientInactiveCaption;
			lblHeader.Font = new Font("Verdana", 12f, FontStyle.Bold, GraphicsUnit.Point, 0);
			lblHeader.Location = new Point(201, 12);
			lblHeader.Margin = new Padding(3);
			lblHeader.Name = "lblHeader";
			lblHeader.Size = new Size(568, 24);
			lblHeader.TabIndex = 7;
			lblHeader.Text = "Settings";
			// 
			// lblSeparator
			// 
			lblSeparator.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			lblSeparator.BorderStyle = BorderStyle.Fixed3D;
			lblSeparator.Location = new Point(201, 413);
			lblSeparator.Name = "lblSeparator";
			lblSeparator.Size = new Size(567, 2);
			lblSeparator.TabIndex = 9;
			// 
			// btnOK
			// 
			btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			btnOK.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			btnOK.Location = new Point(548, 429);
			btnOK.Name = "btnOK";
			btnOK.Size = new Size(99, 41);
			btnOK.TabIndex = 6;
			btnOK.Text = "OK";
			btnOK.UseVisualStyleBackColor = true;
			btnOK.Click += btnOK_Click;
			// 
			// btnCancel
			// 
			btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			btnCancel.Location = new Point(669, 429);
			btnCancel.Name = "btnCancel";
			btnCancel.Size = new Size(99, 41);
			btnCancel.TabIndex = 8;
			btnCancel.Text = "Cancel";
			btnCancel.UseVisualStyleBackColor = true;
			btnCancel.Click += btnCancel_Click;
			// 
			// txtCoreRemoteUri
			// 
			txtCoreRemoteUri.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			txtCoreRemoteUri.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			txtCoreRemoteUri.Location = new Point(6, 89);
			txtCoreRemoteUri.Name = "txtCoreRemoteUri";
			txtCoreRemoteUri.Size = new Size(552, 29);
			txtCoreRemoteUri.TabIndex = 5;
			// 
			// Label18
			// 
			Label18.AutoSize = true;
			Label18.Font = new Font("Verdana", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			Label18.Location = new Point(6, 62);
			Label18.Name = "Label18";
			Label18.Size = new Size(284, 24);
			Label18.TabIndex = 6;
			Label18.Text = "Central";
			// 
			// frmOptions
			// 
			AutoScaleDimensions = new SizeF(6f, 13f);
			AutoScaleMode = AutoScaleMode.Font;
			ClientSize = new Size(776, 482);
			Controls.Add(TableLayoutPanel1);
			Controls.Add(TabControl1);
			Controls.Add(lblHeader);
			Controls.Add(lblSeparator);
			Controls.Add(btnOK);
			Controls.Add(btnCancel);
			Font = new Font("Verdana", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Icon = (Icon)resources.GetObject("$this.Icon");
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "frmOptions";
			StartPosition = FormStartPosition.CenterParent;
			Text = "RFID Settings";
			TableLayoutPanel1.ResumeLayout(false);
			TabControl1.ResumeLayout(false);
			TabGeneral.ResumeLayout(false);
			TabGeneral.PerformLayout();
			TabCentral.ResumeLayout(false);
			TabCentral.PerformLayout();
			grpDebugging.ResumeLayout(false);
			grpDebugging.PerformLayout();
			TabSecurity.ResumeLayout(false);
			grpResourceCode.ResumeLayout(false);
			grpResourceCode.PerformLayout();
			grpAdminCode.ResumeLayout(false);
			grpAdminCode.PerformLayout();
			TabAutoSender.ResumeLayout(false);
			TabAutoSender.PerformLayout();
			TabQuickAccess.ResumeLayout(false);
			TabQuickAccess.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
