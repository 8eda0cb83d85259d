// Stand-in for the maker's NorthernApex.Windows.Forms library, which no registry serves: only the
// members this project calls, written from their callers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;

namespace NorthernApex.Windows.Forms
{
    /// <summary>
    /// Each Add call puts the setting's value into its text box and remembers the rule that
    /// IsControlValid checks the box's text against.
    /// </summary>
    public class FormValidator
    {
        public delegate void MovingFocusToControlDelegate(Control Ctrl);

        /// <summary>Raised with the control that focus goes to because its text broke its rule.</summary>
        public event MovingFocusToControlDelegate MovingFocusToControl;

        private readonly Dictionary<Control, Func<string, bool>> mRules = new Dictionary<Control, Func<string, bool>>();

        public void AddNotBlank(TextBox Box, string Value) => Add(Box, Value, text => !string.IsNullOrWhiteSpace(text));

        public void AddUri(TextBox Box, string Value, bool Required)
            => Add(Box, Value, text => string.IsNullOrWhiteSpace(text) ? !Required : Uri.TryCreate(text, UriKind.Absolute, out _));

        /// <summary>A number from Min to Max, at most MaxLength characters; blank only if AllowBlank.</summary>
        public void AddDouble(TextBox Box, double Value, double Min, double Max, int MaxLength, bool AllowBlank, bool WholeNumber)
        {
            Box.MaxLength = MaxLength;
            Add(Box, Value.ToString(CultureInfo.CurrentCulture), text =>
            {
                if (string.IsNullOrWhiteSpace(text)) return AllowBlank;
                return text.Length <= MaxLength
                       && double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out double v)
                       && v >= Min && v <= Max && (!WholeNumber || v == Math.Floor(v));
            });
        }

        public bool IsControlValid(Control Ctrl)
        {
            if (!mRules.TryGetValue(Ctrl, out Func<string, bool> rule) || rule(Ctrl.Text))
                return true;
            MovingFocusToControl?.Invoke(Ctrl);
            return false;
        }

        private void Add(TextBox Box, string Value, Func<string, bool> Rule)
        {
            Box.Text = Value;
            mRules[Box] = Rule;
        }
    }

    public static class BigMessageBox
    {
        public static DialogResult Show(string Text, string Caption, MessageBoxButtons Buttons, MessageBoxIcon Icon)
            => MessageBox.Show(Text, Caption, Buttons, Icon);
    }
}
