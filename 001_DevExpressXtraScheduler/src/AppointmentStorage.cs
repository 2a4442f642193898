/*
 * Keeps the appointments of a scheduler storage together with the label and status collections
 * that describe them. The base class's members are re-exposed under appointment-specific types by
 * casting. The base class receives an AppointmentCollection and an AppointmentDataManager from the
 * two factory overrides, and the data manager is built around that same collection. The public
 * operations (add, remove, recurrence exceptions, conflicts) forward to the collection. Date
 * ranges can be filtered through the storage's filter event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using DevExpress.Utils;
using DevExpress.Utils.Serializing;
using DevExpress.XtraScheduler.Data;
using DevExpress.XtraScheduler.Native;
namespace DevExpress.XtraScheduler {
	#region AppointmentStorage
	public class AppointmentStorage : PersistentObjectStorage {
		/// <summary>
		/// Both collections are created once in the constructor and never replaced. Reset only
		/// reloads their contents, so outside references to Labels or Statuses stay valid.
		/// </summary>
		AppointmentLabelCollection labels;
		AppointmentStatusCollection statuses;
		public AppointmentStorage(SchedulerStorage storage)
			: base(storage) {
			labels = new AppointmentLabelCollection();
			statuses = new AppointmentStatusCollection();
		}
		#region Properties
		[DXDescription("DevExpress.XtraScheduler.AppointmentStorage,Statuses")]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public AppointmentStatusCollection Statuses { get { return statuses; } }
		/// <summary>
		/// These follow the ComponentModel ShouldSerialize/Reset naming pattern. The designer
		/// writes Statuses only when its content differs from the defaults, and Reset reloads those
		/// defaults.
		/// </summary>
		bool ShouldSerializeStatuses() {
			return !statuses.HasDefaultContent();
		}
		void ResetStatuses() {
			statuses.LoadDefaults();
		}
		[DXDescription("DevExpress.XtraScheduler.AppointmentStorage,Labels")]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public AppointmentLabelCollection Labels { get { return labels; } }
		bool ShouldSerializeLabels() {
			return !labels.HasDefaultContent();
		}
		void ResetLabels() {
			labels.LoadDefaults();
		}
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new AppointmentDataManager DataManager { get { return (AppointmentDataManager)base.DataManager; } }
		[DXDescription("DevExpress.XtraScheduler.AppointmentStorage,Item")]
		public Appointment this[int index] { get { return (Appointment)base[index]; } }
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Category("Data")]
		public new AppointmentCollection Items { get { return (AppointmentCollection)base.Items; } }
		[DXDescription("DevExpress.XtraScheduler.AppointmentStorage,Mappings")]
		[Category("Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public new AppointmentMappingInfo Mappings { get { return (AppointmentMappingInfo)base.Mappings; } }
		[Category("Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[DXDescription("DevExpress.XtraScheduler.AppointmentStorage,CustomFieldMappings")]
		public new AppointmentCustomFieldMappingCollection CustomFieldMappings { get { return (AppointmentCustomFieldMappingCollection)base.CustomFieldMappings; } }
		[Category("Behavior"), DefaultValue(DateSavingType.LocalTime)]
		[DXDescription("DevExpress.XtraScheduler.AppointmentStorage,DateSaving")]
		public DateSavingType DateSaving { get { return DataManager.DateSaving; } set { DataManager.DateSaving = value; } }
		[Browsable(false)]
		public bool SupportsRecurrence { get { return DataManager.Mappings["Type"] != null && DataManager.Mappings["RecurrenceInfo"] != null; } }
		[Browsable(false)]
		public bool SupportsReminders { get { return DataManager.Mappings["ReminderInfo"] != null; } }
		#endregion
		protected override PersistentObjectCollection CreateCollection() {
			return new AppointmentCollection(Storage);
		}
		protected override DataManager CreateDataManager() {
			return new AppointmentDataManager(Storage, Items);
		}
		/// <summary>
		/// With no filter handler assigned, the range query result is returned as is, with no
		/// per-item event cost.
		/// </summary>
		protected internal AppointmentBaseCollection GetFilteredAppointments(DateTime start, DateTime end) {
			if (!Storage.OnFilterAppointmentAssigned)
				return Items.GetAppointments(start, end);
			AppointmentBaseCollection result = new AppointmentBaseCollection();
			AppointmentBaseCollection appointments = Items.GetAppointments(start, end);
			int count = appointments.Count;
			// The filter event is raised once per appointment, and only items whose Cancel stays
			// false are kept. For example, if 3 appointments fall in range and the handler cancels
			// one, the result holds 2.
			for (int i = 0; i < count; i++) {
				Appointment apt = appointments[i];
				PersistentObjectCancelEventArgs args = new PersistentObjectCancelEventArgs(apt);
				Storage.RaiseFilterAppointment(args);
				if (!args.Cancel)
					result.Add(apt);
			}
			// When a handler is assigned, this is a new collection, so adding to it does not
			// change Items.
			return result;
		}
		/// <summary>
		/// From here on, each method only delegates to Items, so its checks and events come from
		/// the collection.
		/// </summary>
		public bool IsNewAppointment(Appointment apt) {
			return Items.IsNewAppointment(apt);
		}
		public void AddRange(Appointment[] items) {
			Items.AddRange(items);
		}
		public int Add(Appointment apt) {
			return Items.Add(apt);
		}
		public void Remove(Appointment apt) {
			Items.Remove(apt);
		}
		public bool Contains(Appointment apt) {
			return Items.Contains(apt);
		}
		public AppointmentBaseCollection GetExceptions(Appointment pattern) {
			return Items.GetExceptions(pattern);
		}
		/// <summary>
		/// The occurrence is identified by its recurrence index within the pattern appointment's
		/// series.
		/// </summary>
		public Appointment GetOccurrence(Appointment pattern, int recurrenceIndex) {
			return Items.GetOccurrence(pattern, recurrenceIndex);
		}
		public Appointment CreateException(Appointment pattern, AppointmentType type, int recurrenceIndex) {
			return Items.CreateException(pattern, type, recurrenceIndex);
		}
		/// <summary>
		/// This undoes a change made with CreateException for the given appointment's occurrence.
		/// </summary>
		public void RestoreOccurrence(Appointment apt) {
			Items.RestoreOccurrence(apt);
		}
		public AppointmentBaseCollection GetConflicts(Appointment appointment, TimeInterval interval) {
			return Items.GetConflicts(appointment, interval);
		}
	}
	#endregion
}
