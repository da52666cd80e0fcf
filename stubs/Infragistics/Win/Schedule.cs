// Stand-in for Infragistics.Win.UltraWinSchedule (UltraCalendarCombo) on a DateTimePicker.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinSchedule
{
    public class UltraCalendarCombo : DateTimePicker, ISupportInitialize
    {
        Appearance appearance;
        public UltraCalendarCombo() { Format = DateTimePickerFormat.Short; }
        public new object Value { get => base.Value; set => base.Value = Convert.ToDateTime(value); }
        public Appearance Appearance { get => appearance; set { appearance = value; appearance?.ApplyTo(this); } }
        /// <summary>
        /// Date buttons are kept but never shown here; Infragistics shows them in the calendar
        /// dropdown.
        /// </summary>
        public List<CalendarCombo.DateButton> DateButtons { get; } = new List<CalendarCombo.DateButton>();
        public int NonAutoSizeHeight { get; set; }
        public void BeginInit() { }
        public void EndInit() => appearance?.ApplyTo(this);
    }
}

namespace Infragistics.Win.UltraWinSchedule.CalendarCombo
{
    public class DateButton { }
}
