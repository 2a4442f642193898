using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;

namespace DevExpress.XtraScheduler {
	#region PersistentObject
	/// <summary>
	/// An object loaded from a data-source row. CustomFields holds the custom-field values by name.
	/// </summary>
	public class PersistentObject {
		readonly Hashtable customFields = new Hashtable();
		public Hashtable CustomFields { get { return customFields; } }
	}
	#endregion
	#region Resource
	public class Resource : PersistentObject {
		object id;
		public object Id { get { return id; } }
		public void SetId(object id) { this.id = id; }
		public string Caption { get; set; }
		public Color Color { get; set; }
	}
	#endregion
	#region AppointmentType
	public enum AppointmentType { Normal, Pattern, Occurrence, ChangedOccurrence, DeletedOccurrence }
	#endregion
	#region RecurrenceInfo
	/// <summary>
	/// A pattern repeats every Periodicity days, OccurrenceCount times. Its text form, as a data
	/// column holds it, is "Periodicity;OccurrenceCount".
	/// </summary>
	public class RecurrenceInfo {
		public int Periodicity { get; set; } = 1;
		public int OccurrenceCount { get; set; } = 1;
		public override string ToString() { return Periodicity + ";" + OccurrenceCount; }
		public static RecurrenceInfo Parse(string text) {
			string[] parts = text.Split(';');
			return new RecurrenceInfo { Periodicity = Convert.ToInt32(parts[0]), OccurrenceCount = Convert.ToInt32(parts[1]) };
		}
	}
	#endregion
	#region Appointment
	public class Appointment : PersistentObject {
		public Appointment() : this(AppointmentType.Normal) {
		}
		public Appointment(AppointmentType type) {
			Type = type;
		}
		public Appointment(AppointmentType type, DateTime start, DateTime end) : this(type) {
			Start = start;
			End = end;
		}
		public DateTime Start { get; set; }
		public DateTime End { get; set; }
		public bool AllDay { get; set; }
		public int StatusId { get; set; }
		public AppointmentType Type { get; set; }
		public RecurrenceInfo RecurrenceInfo { get; set; }
		public string ReminderInfo { get; set; }
		/// <summary>The pattern of an occurrence or exception, else null.</summary>
		public Appointment RecurrencePattern { get; internal set; }
		/// <summary>The occurrence's index in its pattern's series.</summary>
		public int RecurrenceIndex { get; internal set; }
		internal bool IntersectsWith(DateTime start, DateTime end) {
			return Start < end && End > start;
		}
	}
	#endregion
	#region TimeInterval
	public class TimeInterval {
		public TimeInterval(DateTime start, DateTime end) {
			Start = start;
			End = end;
		}
		public DateTime Start { get; private set; }
		public DateTime End { get; private set; }
	}
	#endregion
	#region PersistentObjectCancelEventArgs
	public class PersistentObjectCancelEventArgs : CancelEventArgs {
		readonly object obj;
		public PersistentObjectCancelEventArgs(object obj) {
			this.obj = obj;
		}
		public object Object { get { return obj; } }
	}
	#endregion
	#region DateSavingType
	public enum DateSavingType { LocalTime, Utc }
	#endregion
}
