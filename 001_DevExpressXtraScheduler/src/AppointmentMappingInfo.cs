using System;
using System.Collections;
using System.ComponentModel;
using DevExpress.XtraScheduler.Data;
using DevExpress.XtraScheduler.Native;

namespace DevExpress.XtraScheduler {
	/// <summary>
	/// Holds the data-source column names of the appointment mappings; with none configured, each
	/// mapping uses a column named after it.
	/// </summary>
	public class AppointmentMappingInfo : MappingInfoBase {
		string allDay = String.Empty, status = String.Empty, type = String.Empty, recurrenceInfo = String.Empty, reminderInfo = String.Empty;
		public AppointmentMappingInfo(AppointmentDataManager dataManager)
			: base(dataManager) {
		}
		[DefaultValue("")]
		public string AllDay { get { return allDay; } set { Set(ref allDay, value); } }
		[DefaultValue("")]
		public string Status { get { return status; } set { Set(ref status, value); } }
		[DefaultValue("")]
		public string Type { get { return type; } set { Set(ref type, value); } }
		[DefaultValue("")]
		public string RecurrenceInfo { get { return recurrenceInfo; } set { Set(ref recurrenceInfo, value); } }
		[DefaultValue("")]
		public string ReminderInfo { get { return reminderInfo; } set { Set(ref reminderInfo, value); } }
		void Set(ref string field, string value) {
			if (field == value)
				return;
			field = value;
			RaiseChanged();
		}
		public override string[] GetRequiredMappingNames() {
			return new string[0];
		}
		protected internal override Hashtable CreateMemberHash(bool useDefault) {
			Hashtable result = new Hashtable();
			result["AllDay"] = useDefault ? "AllDay" : AllDay;
			result["Status"] = useDefault ? "Status" : Status;
			result["Type"] = useDefault ? "Type" : Type;
			result["RecurrenceInfo"] = useDefault ? "RecurrenceInfo" : RecurrenceInfo;
			result["ReminderInfo"] = useDefault ? "ReminderInfo" : ReminderInfo;
			return result;
		}
		protected internal override ICollection CreateMappingsCore(Hashtable memberHash) {
			ArrayList result = new ArrayList();
			AddMapping(result, new AppointmentAllDayMapping(), Convert.ToString(memberHash["AllDay"]));
			AddMapping(result, new AppointmentStatusMapping(), Convert.ToString(memberHash["Status"]));
			AddMapping(result, new AppointmentTypeMapping(), Convert.ToString(memberHash["Type"]));
			AddMapping(result, new AppointmentRecurrenceInfoMapping(), Convert.ToString(memberHash["RecurrenceInfo"]));
			AddMapping(result, new AppointmentReminderInfoMapping(), Convert.ToString(memberHash["ReminderInfo"]));
			return result;
		}
	}
}
