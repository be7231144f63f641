// A stand-in of BetterEditBox.BetterDateTimePicker for this program's build and tests: a WinForms
// DateTimePicker whose Value is an Object, as the program's forms use it (the designers assign text
// such as "11/03/2025", the code reads it through CDate and compares it with a Date). Text is read in
// the DateFormat's pattern (day/month/year), whatever the culture. With AllowNull, Value may be
// Nothing and the box shows empty.
using System;
using System.Globalization;
using System.Windows.Forms;

namespace BetterEditBox
{
    public class BetterDateTimePicker : DateTimePicker
    {
        public enum DateFormatTypes { ptBR, ddMMyyyy }

        DateFormatTypes dateFormat;
        bool isNull;

        public BetterDateTimePicker()
        {
            Format = DateTimePickerFormat.Custom;
            DateFormat = DateFormatTypes.ptBR;
        }

        public bool AllowNull { get; set; }

        public DateFormatTypes DateFormat
        {
            get => dateFormat;
            set { dateFormat = value; ShowValue(); }
        }

        /// <summary>The date (a Date), or Nothing when AllowNull is set and no date is chosen. Takes a
        /// Date, a text in the DateFormat's pattern (or the current culture's), or Nothing.</summary>
        public new object Value
        {
            get => isNull ? null : (object)base.Value;
            set
            {
                if (value == null || value is DBNull || (value is string s && s.Trim().Length == 0))
                {
                    if (!AllowNull) return;
                    isNull = true;
                }
                else
                {
                    base.Value = value is DateTime d ? d : Parse(Convert.ToString(value, CultureInfo.CurrentCulture));
                    isNull = false;
                }
                ShowValue();
            }
        }

        /// <summary>Both formats show and read day/month/year.</summary>
        const string Pattern = "dd/MM/yyyy";

        DateTime Parse(string text) =>
            DateTime.TryParseExact(text.Trim(), Pattern, CultureInfo.InvariantCulture, DateTimeStyles.None, out var d) ? d : DateTime.Parse(text, CultureInfo.CurrentCulture);

        void ShowValue() { CustomFormat = isNull ? " " : Pattern; }

        protected override void OnValueChanged(EventArgs eventargs)
        {
            isNull = false;
            ShowValue();
            base.OnValueChanged(eventargs);
        }
    }
}
