using System;
using System.Collections;
using DevExpress.XtraScheduler.Data;

namespace DevExpress.XtraScheduler {
	#region PersistentObjectCollection
	public class PersistentObjectCollection : CollectionBase {
		public PersistentObject this[int index] { get { return (PersistentObject)List[index]; } }
		public int Add(PersistentObject obj) { return List.Add(obj); }
	}
	#endregion
	#region AppointmentBaseCollection
	public class AppointmentBaseCollection : CollectionBase {
		public Appointment this[int index] { get { return (Appointment)List[index]; } }
		public int Add(Appointment apt) { return List.Add(apt); }
		public bool Contains(Appointment apt) { return List.Contains(apt); }
	}
	#endregion
	#region PersistentObjectStorage
	/// <summary>
	/// Makes its collection, then the data manager that fills it.
	/// </summary>
	public abstract class PersistentObjectStorage {
		readonly SchedulerStorage storage;
		readonly PersistentObjectCollection items;
		readonly DataManager dataManager;
		protected PersistentObjectStorage(SchedulerStorage storage) {
			this.storage = storage;
			items = CreateCollection();
			dataManager = CreateDataManager();
		}
		public SchedulerStorage Storage { get { return storage; } }
		public DataManager DataManager { get { return dataManager; } }
		public PersistentObjectCollection Items { get { return items; } }
		public PersistentObject this[int index] { get { return items[index]; } }
		public MappingInfoBase Mappings { get { return dataManager.MappingInfo; } }
		public CustomFieldMappingCollectionBase CustomFieldMappings { get { return dataManager.CustomFieldMappings; } }
		/// <summary>The DataTable or list whose rows fill Items.</summary>
		public object DataSource { get { return dataManager.DataSource; } set { dataManager.DataSource = value; } }
		protected abstract PersistentObjectCollection CreateCollection();
		protected abstract DataManager CreateDataManager();
	}
	#endregion
	#region SchedulerStorage
	public class SchedulerStorage {
		readonly AppointmentStorage appointments;
		public SchedulerStorage() {
			appointments = new AppointmentStorage(this);
		}
		public AppointmentStorage Appointments { get { return appointments; } }
		/// <summary>Raised for each appointment of a period; setting Cancel leaves it out.</summary>
		public event EventHandler<PersistentObjectCancelEventArgs> FilterAppointment;
		protected internal bool OnFilterAppointmentAssigned { get { return FilterAppointment != null; } }
		protected internal void RaiseFilterAppointment(PersistentObjectCancelEventArgs args) {
			if (FilterAppointment != null)
				FilterAppointment(this, args);
		}
		/// <summary>The appointments of the period that the FilterAppointment handlers keep.</summary>
		public AppointmentBaseCollection GetAppointments(DateTime start, DateTime end) {
			return appointments.GetFilteredAppointments(start, end);
		}
	}
	#endregion
	#region AppointmentCollection
	/// <summary>
	/// The storage's appointments: normal ones, patterns, and the patterns' exceptions (changed
	/// or deleted occurrences). A pattern repeats every RecurrenceInfo.Periodicity days,
	/// RecurrenceInfo.OccurrenceCount times.
	/// </summary>
	public class AppointmentCollection : PersistentObjectCollection {
		readonly SchedulerStorage storage;
		public AppointmentCollection(SchedulerStorage storage) {
			this.storage = storage;
		}
		public SchedulerStorage Storage { get { return storage; } }
		public new Appointment this[int index] { get { return (Appointment)base[index]; } }
		public int Add(Appointment apt) { return base.Add(apt); }
		public void AddRange(Appointment[] items) {
			foreach (Appointment apt in items)
				Add(apt);
		}
		/// <summary>Removes the appointment; a pattern's exceptions go with it.</summary>
		public void Remove(Appointment apt) {
			foreach (Appointment exception in GetExceptions(apt))
				List.Remove(exception);
			List.Remove(apt);
		}
		public bool Contains(Appointment apt) { return List.Contains(apt); }
		public bool IsNewAppointment(Appointment apt) { return !Contains(apt); }
		/// <summary>
		/// A new collection of the appointments that overlap the period: occurrences of patterns
		/// included, exceptions applied.
		/// </summary>
		public AppointmentBaseCollection GetAppointments(DateTime start, DateTime end) {
			AppointmentBaseCollection result = new AppointmentBaseCollection();
			foreach (Appointment apt in List) {
				if (apt.Type == AppointmentType.Pattern) {
					for (int i = 0; i < apt.RecurrenceInfo.OccurrenceCount; i++) {
						Appointment occurrence = FindException(apt, i) ?? GetOccurrence(apt, i);
						if (occurrence.Type != AppointmentType.DeletedOccurrence && occurrence.IntersectsWith(start, end))
							result.Add(occurrence);
					}
				}
				else if (apt.RecurrencePattern == null && apt.IntersectsWith(start, end))
					result.Add(apt);
			}
			return result;
		}
		public AppointmentBaseCollection GetExceptions(Appointment pattern) {
			AppointmentBaseCollection result = new AppointmentBaseCollection();
			foreach (Appointment apt in List)
				if (apt.RecurrencePattern == pattern)
					result.Add(apt);
			return result;
		}
		Appointment FindException(Appointment pattern, int recurrenceIndex) {
			foreach (Appointment apt in GetExceptions(pattern))
				if (apt.RecurrenceIndex == recurrenceIndex)
					return apt;
			return null;
		}
		/// <summary>The pattern's occurrence at the index; null past the series' end.</summary>
		public Appointment GetOccurrence(Appointment pattern, int recurrenceIndex) {
			return MakeOccurrence(pattern, AppointmentType.Occurrence, recurrenceIndex);
		}
		Appointment MakeOccurrence(Appointment pattern, AppointmentType type, int recurrenceIndex) {
			if (pattern.Type != AppointmentType.Pattern || recurrenceIndex < 0 || recurrenceIndex >= pattern.RecurrenceInfo.OccurrenceCount)
				return null;
			TimeSpan offset = TimeSpan.FromDays(pattern.RecurrenceInfo.Periodicity * recurrenceIndex);
			Appointment occurrence = new Appointment(type, pattern.Start + offset, pattern.End + offset);
			occurrence.AllDay = pattern.AllDay;
			occurrence.StatusId = pattern.StatusId;
			occurrence.RecurrencePattern = pattern;
			occurrence.RecurrenceIndex = recurrenceIndex;
			return occurrence;
		}
		/// <summary>
		/// Adds a changed or deleted occurrence in place of the pattern's occurrence at the index.
		/// </summary>
		public Appointment CreateException(Appointment pattern, AppointmentType type, int recurrenceIndex) {
			if (type != AppointmentType.ChangedOccurrence && type != AppointmentType.DeletedOccurrence)
				throw new ArgumentException("An exception is a changed or a deleted occurrence", "type");
			Appointment exception = MakeOccurrence(pattern, type, recurrenceIndex);
			if (exception != null) {
				Appointment existing = FindException(pattern, recurrenceIndex);
				if (existing != null)
					Remove(existing);
				Add(exception);
			}
			return exception;
		}
		/// <summary>Removes the exception, so the pattern's own occurrence comes back.</summary>
		public void RestoreOccurrence(Appointment apt) {
			if (apt.RecurrencePattern != null)
				Remove(apt);
		}
		/// <summary>
		/// The other appointments that overlap the interval: not the appointment itself, an
		/// occurrence of the same pattern and index, or a pattern's own occurrences.
		/// </summary>
		public AppointmentBaseCollection GetConflicts(Appointment appointment, TimeInterval interval) {
			AppointmentBaseCollection result = new AppointmentBaseCollection();
			foreach (Appointment apt in GetAppointments(interval.Start, interval.End))
				if (apt != appointment && apt.RecurrencePattern != appointment && !(apt.RecurrencePattern != null && apt.RecurrencePattern == appointment.RecurrencePattern && apt.RecurrenceIndex == appointment.RecurrenceIndex))
					result.Add(apt);
			return result;
		}
	}
	#endregion
}
