using System;
using System.Collections;
using System.ComponentModel;

namespace DevExpress.XtraScheduler.Data {
	#region IDataManagerProvider
	public interface IDataManagerProvider {
		DataManager DataManager { get; }
	}
	#endregion
	#region DataManager
	/// <summary>
	/// Fills a collection from a data source (a DataTable or a list): one object a row, each
	/// active mapping and custom-field mapping given the value of the row's column named by its
	/// Member. It loads again whenever a mapping or custom-field mapping changes.
	/// </summary>
	public abstract class DataManager {
		readonly PersistentObjectCollection items;
		readonly MappingInfoBase mappingInfo;
		readonly CustomFieldMappingCollectionBase customFieldMappings;
		MappingCollection mappings = new MappingCollection();
		object dataSource;
		protected DataManager(PersistentObjectCollection items) {
			this.items = items;
			mappingInfo = CreateMappingInfo();
			customFieldMappings = CreateCustomFieldMappings();
			customFieldMappings.CollectionChanged += delegate { Reload(); };
			Reload();
		}
		public PersistentObjectCollection Items { get { return items; } }
		public MappingInfoBase MappingInfo { get { return mappingInfo; } }
		public CustomFieldMappingCollectionBase CustomFieldMappings { get { return customFieldMappings; } }
		/// <summary>The active mappings, by name; null for a name that is unmapped.</summary>
		public MappingCollection Mappings { get { return mappings; } }
		public object DataSource {
			get { return dataSource; }
			set {
				if (dataSource != null)
					items.Clear();
				dataSource = value;
				Reload();
			}
		}
		protected abstract MappingInfoBase CreateMappingInfo();
		protected abstract CustomFieldMappingCollectionBase CreateCustomFieldMappings();
		protected abstract PersistentObject CreateObject();
		/// <summary>
		/// Rebuilds the active mappings and, when there is a data source, the collection. Nothing
		/// is loaded while a required mapping is unmapped.
		/// </summary>
		protected internal void Reload() {
			if (mappingInfo == null || customFieldMappings == null)
				return;
			mappings = new MappingCollection();
			mappings.AddRange(mappingInfo.CreateMappings());
			if (dataSource == null)
				return;
			items.Clear();
			foreach (string name in mappingInfo.GetRequiredMappingNames())
				if (mappings[name] == null)
					return;
			IList rows = dataSource is IListSource ? ((IListSource)dataSource).GetList() : (IList)dataSource;
			foreach (object row in rows) {
				PersistentObject obj = CreateObject();
				PropertyDescriptorCollection columns = TypeDescriptor.GetProperties(row);
				foreach (MappingBase mapping in mappings)
					SetValue(obj, mapping, columns, row);
				foreach (MappingBase mapping in customFieldMappings)
					SetValue(obj, mapping, columns, row);
				items.Add(obj);
			}
		}
		static void SetValue(PersistentObject obj, MappingBase mapping, PropertyDescriptorCollection columns, object row) {
			PropertyDescriptor column = columns.Find(mapping.Member, true);
			if (column != null)
				mapping.SetValue(obj, column.GetValue(row));
		}
	}
	#endregion
	#region ResourceDataManager
	public class ResourceDataManager : DataManager {
		public ResourceDataManager()
			: base(new PersistentObjectCollection()) {
		}
		public new ResourceMappingInfo MappingInfo { get { return (ResourceMappingInfo)base.MappingInfo; } }
		protected override MappingInfoBase CreateMappingInfo() { return new ResourceMappingInfo(this); }
		protected override CustomFieldMappingCollectionBase CreateCustomFieldMappings() { return new ResourceCustomFieldMappingCollection(this); }
		protected override PersistentObject CreateObject() { return new Resource(); }
	}
	#endregion
	#region AppointmentDataManager
	public class AppointmentDataManager : DataManager {
		readonly SchedulerStorage storage;
		public AppointmentDataManager(SchedulerStorage storage, AppointmentCollection items)
			: base(items) {
			this.storage = storage;
		}
		public SchedulerStorage Storage { get { return storage; } }
		public DateSavingType DateSaving { get; set; }
		protected override MappingInfoBase CreateMappingInfo() { return new AppointmentMappingInfo(this); }
		protected override CustomFieldMappingCollectionBase CreateCustomFieldMappings() { return new AppointmentCustomFieldMappingCollection(this); }
		protected override PersistentObject CreateObject() { return new Appointment(); }
	}
	#endregion
	#region MappingInfoBase
	/// <summary>
	/// The column names of a data manager's built-in mappings. While no name is configured, the
	/// default column names are used.
	/// </summary>
	public abstract class MappingInfoBase {
		readonly DataManager dataManager;
		protected MappingInfoBase(DataManager dataManager) {
			this.dataManager = dataManager;
		}
		/// <summary>Reports a changed name: the data manager loads again.</summary>
		protected void RaiseChanged() {
			if (dataManager != null)
				dataManager.Reload();
		}
		public abstract string[] GetRequiredMappingNames();
		protected internal abstract Hashtable CreateMemberHash(bool useDefault);
		protected internal abstract ICollection CreateMappingsCore(Hashtable memberHash);
		/// <summary>The active mappings.</summary>
		public ICollection CreateMappings() {
			bool configured = false;
			foreach (object member in CreateMemberHash(false).Values)
				configured |= !String.IsNullOrEmpty(Convert.ToString(member));
			return CreateMappingsCore(CreateMemberHash(!configured));
		}
		/// <summary>A mapping with no member is left out, so it counts as unmapped.</summary>
		protected void AddMapping(ArrayList target, MappingBase mapping, string member) {
			if (mapping == null || String.IsNullOrEmpty(member))
				return;
			mapping.Member = member;
			target.Add(mapping);
		}
	}
	#endregion
}
