using System;
using DevExpress.XtraScheduler;

namespace DevExpress.XtraScheduler.Native {
	#region AppointmentTypeMapping
	public class AppointmentTypeMapping : MappingBase {
		public override string Name { get { return "Type"; } set { } }
		public override Type Type { get { return typeof(System.Int32); } }
		protected override object GetValueCore(PersistentObject obj) { return (int)((Appointment)obj).Type; }
		/// <summary>
		/// The column holds the AppointmentType as a number; DBNull gives Normal.
		/// </summary>
		protected override void SetValueCore(PersistentObject obj, object val) {
			((Appointment)obj).Type = val is DBNull ? AppointmentType.Normal : (AppointmentType)Convert.ToInt32(val);
		}
	}
	#endregion
	#region AppointmentRecurrenceInfoMapping
	public class AppointmentRecurrenceInfoMapping : StringPropertyMapping {
		public override string Name { get { return "RecurrenceInfo"; } set { } }
		protected override object GetValueCore(PersistentObject obj) { return Convert.ToString(((Appointment)obj).RecurrenceInfo); }
		/// <summary>
		/// An empty text gives no recurrence info.
		/// </summary>
		protected override void SetValueCore(PersistentObject obj, object val) {
			string text = ValueToString(val);
			((Appointment)obj).RecurrenceInfo = text.Length == 0 ? null : RecurrenceInfo.Parse(text);
		}
	}
	#endregion
	#region AppointmentReminderInfoMapping
	public class AppointmentReminderInfoMapping : StringPropertyMapping {
		public override string Name { get { return "ReminderInfo"; } set { } }
		protected override object GetValueCore(PersistentObject obj) { return ((Appointment)obj).ReminderInfo; }
		protected override void SetValueCore(PersistentObject obj, object val) { ((Appointment)obj).ReminderInfo = ValueToString(val); }
	}
	#endregion
}
