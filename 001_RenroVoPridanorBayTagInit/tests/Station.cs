/*
 * Gives the tests a fixed environment. A fresh temporary folder per run is set as XDG_CONFIG_HOME,
 * and the field file and reader serial are passed through environment variables. Pump keeps the
 * WinForms message loop running while a test polls a condition, Private and Call reach non-public
 * instance members by reflection, and Dialogs answers windows from a WinForms timer. The assembly
 * attribute turns off parallel runs, since all tests share these variables, the one field file and
 * the static App.Configuration.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using RenroVo.Pridanor.TagStructure;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenroVo.Pridanor.BayTagInit.Tests
{
    /// <summary>
    /// The tests' own settings folder and stand-in reader field, and the pumping of the UI thread.
    /// </summary>
    internal static class Station
    {
        public const string Serial = "SN-TEST";
        public const string BayTagLine = "3108.0402.5730.3141.3032.4233.0007 E280.1130.2000.3A41.0B52.0F13";
        public const string BlankTagLine = "3000.0000.0000.0000.0000.0000.0000 E280.1130.2000.0A41.0B52.0F13";
        public const string SgtinTagLine = "3000.3074.2571.7400.0000.0000.0001 E280.1130.2000.3A41.0B52.0F14";

        /// <summary>
        /// A new GUID per run keeps separate runs from sharing a field file or a settings file.
        /// </summary>
        public static readonly string Folder = Path.Combine(Path.GetTempPath(), "baytaginit-tests-" + Guid.NewGuid().ToString("N"));

        public static string SettingsFile => RenroVo.Pridanor.TagVerify.AppConfig.ConfigurationFile;

        /// <summary>
        /// The static constructor runs before any member of Station is first used, so the folder
        /// exists and BayTag96Factory.Register has been called before a test touches a tag.
        /// </summary>
        static Station()
        {
            Directory.CreateDirectory(Folder);
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder);
            BayTag96Factory.Register();
        }

        /// <summary>Puts the tags in the stand-in reader's field; the reader is plugged in or not.</summary>
        public static string Field(bool ReaderPresent, params string[] Lines)
        {
            // Every call overwrites the same field.txt, and an empty Lines gives an empty field.
            string file = Path.Combine(Folder, "field.txt");
            File.WriteAllLines(file, Lines);
            Environment.SetEnvironmentVariable("RFID_STANDIN_FIELD", file);
            // Setting the variable to null removes it, and the reader then reads as absent.
            Environment.SetEnvironmentVariable("RFID_STANDIN_SERIAL", ReaderPresent ? Serial : null);
            return file;
        }

        /// <summary>Runs the UI thread's messages until Done or the time is up.</summary>
        public static bool Pump(Func<bool> Done, int Timeout_ms = 10000)
        {
            Stopwatch watch = Stopwatch.StartNew();
            // Done is checked again after the loop, so a condition that turns true on the last
            // pass still counts. The default limit is 10000 ms.
            while (!Done() && watch.ElapsedMilliseconds < Timeout_ms)
            {
                // DoEvents runs the timer ticks and BeginInvoke calls queued on this thread. That
                // is how Dialogs and the form make progress while a test waits.
                Application.DoEvents();
                Thread.Sleep(20);
            }
            return Done();
        }

        /// <summary>
        /// Throws NullReferenceException when no such non-public instance field exists, and
        /// InvalidCastException when its value is not a T.
        /// </summary>
        public static T Private<T>(object Owner, string Name)
            => (T)Owner.GetType().GetField(Name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Owner);

        public static object Call(object Owner, string Name)
            => Owner.GetType().GetMethod(Name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Owner, null);

        /// <summary>
        /// Waits until the form reports RFIDReady and the serial label turns lime green, the state
        /// these tests take as connected.
        /// </summary>
        public static frmMain StartedMainWindow(frmMain form = null)
        {
            form = form ?? new frmMain();
            form.Show();
            Assert.True(Pump(() => form.RFIDReady && form.lb_expl_SerialNumber.BackColor == System.Drawing.Color.LimeGreen));
            return form;
        }
    }

    /// <summary>
    /// Answers the dialogs that open, in turn, by their captions, and keeps what each said.
    /// </summary>
    internal sealed class Dialogs : IDisposable
    {
        /// <summary>
        /// A WinForms timer ticks on the UI thread, so it keeps firing inside a modal dialog's
        /// message loop and while Pump calls DoEvents.
        /// </summary>
        private readonly System.Windows.Forms.Timer mTimer = new System.Windows.Forms.Timer { Interval = 50 };
        private readonly Queue<KeyValuePair<string, Action<Form>>> mSteps = new Queue<KeyValuePair<string, Action<Form>>>();

        public readonly List<string> Said = new List<string>();

        public Dialogs()
        {
            mTimer.Tick += Tick;
            mTimer.Start();
        }

        public Dialogs Then(string Caption, Action<Form> Answer)
        {
            mSteps.Enqueue(new KeyValuePair<string, Action<Form>>(Caption, Answer));
            return this;
        }

        public Dialogs ThenClose(string Caption) => Then(Caption, f => f.Close());

        public Dialogs ThenPassword(string Code) => Then("Enter Password", f =>
        {
            ((frmEnterPassword)f).txtPassword.Text = Code;
            ((frmEnterPassword)f).btnOk.PerformClick();
        });

        public bool Done => mSteps.Count == 0;

        private void Tick(object sender, EventArgs e)
        {
            if (mSteps.Count == 0) return;
            // Only the head of the queue is matched, so steps are answered strictly in order. A
            // dialog that opens early just waits until its turn.
            Form form = Application.OpenForms.Cast<Form>().ToList().FirstOrDefault(f => f.Visible && f.Text == mSteps.Peek().Key);
            if (form == null) return;
            Action<Form> answer = mSteps.Dequeue().Value;
            // The non-public msgbox_text field, when the form has one, is recorded in place of the
            // caption.
            Said.Add(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(form) as string ?? form.Text);
            // Answered after this tick returns, so a dialog that the answer opens still gets ticks.
            form.BeginInvoke(answer, form);
        }

        public void Dispose() => mTimer.Dispose();
    }
}
