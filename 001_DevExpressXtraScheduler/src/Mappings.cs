/*
 * Defines the mapping contract between a persistent object and a data member, plus the collections
 * that hold mappings. GetValue and SetValue wrap the subclass accessors and swallow any exception,
 * so a failed read yields null and a failed write is dropped. MappingCollection keeps a list and a
 * name table that insert, remove and clear keep in step. The custom field collection also re-keys
 * that table when a mapping raises Changed and hands each mapping its DataManager.
 */
using System;
using System.Collections;
using System.ComponentModel;
using DevExpress.Utils.Design;
using DevExpress.XtraScheduler;
using DevExpress.XtraScheduler.Data;
using DevExpress.XtraScheduler.Native;

namespace DevExpress.XtraScheduler {
	#region MappingBase
	public abstract class MappingBase {
		string member = String.Empty;
		[DXDescription("DevExpress.XtraScheduler.MappingBase,Name")]
		public abstract string Name { get; set; }
		[DXDescription("DevExpress.XtraScheduler.MappingBase,Member")]
		public virtual string Member {
			get { return member; }
			set { member = value; }
		}
		[Browsable(false)]
		public abstract Type Type { get; }
		protected MappingBase() {
			// Name is read before the subclass constructor body runs, so built-in mappings with a
			// fixed Name get it as their default Member, while custom mappings get an empty
			// string.
			member = Name;
		}
		public object GetValue(PersistentObject obj) {
			try {
				return GetValueCore(obj);
			}
			catch {
				return null;
			}
		}
		protected abstract object GetValueCore(PersistentObject obj);
		public void SetValue(PersistentObject obj, object val) {
			try {
				SetValueCore(obj, val);
			}
			catch {
			}
		}
		protected abstract void SetValueCore(PersistentObject obj, object val);
	}
	#endregion
	#region MappingCollection
	[ListBindable(BindableSupport.No)]
	public class MappingCollection : NotificationCollection {
		/// <summary>
		/// Name to mapping table; with duplicate names the most recently inserted mapping wins.
		/// </summary>
		Hashtable nameHash;
		public MappingCollection() {
			this.nameHash = new Hashtable();
		}
		protected Hashtable NameHash { get { return nameHash; } }
		[DXDescription("DevExpress.XtraScheduler.MappingCollection,Item")]
		public MappingBase this[int index] {
			get {
				if (index < 0 || index >= Count)
					return null;
				return (MappingBase)List[index];
			}
		}
		[DXDescription("DevExpress.XtraScheduler.MappingCollection,Item")]
		public MappingBase this[string name] { get { return NameHash[name] as MappingBase; } }
		#region IndexOf, AddRange, Add, Insert
		public int IndexOf(MappingBase mapping) { return List.IndexOf(mapping); }
		public void AddRange(ICollection c) {
			foreach (MappingBase mapping in c)
				Add(mapping);
		}
		/// <summary>
		/// A mapping already in the list is not added again; its existing index is returned, so
		/// adding the same mapping twice returns 0 both times in an empty collection.
		/// </summary>
		public int Add(MappingBase mapping) {
			if (IndexOf(mapping) < 0)
				return List.Add(mapping);
			return IndexOf(mapping);
		}
		public void Insert(int index, MappingBase mapping) {
			if (IndexOf(mapping) < 0)
				List.Insert(index, mapping);
		}
		#endregion
		protected override void OnInsertComplete(int index, object value) {
			base.OnInsertComplete(index, value);
			MappingBase mapping = value as MappingBase;
			NameHash[mapping.Name] = mapping;
		}
		#region Remove
		public void Remove(MappingBase mapping) { List.Remove(mapping); }
		protected override void OnRemoveComplete(int index, object value) {
			base.OnRemoveComplete(index, value);
			MappingBase mapping = value as MappingBase;
			// Acts only when the table points at the removed mapping; the scan then re-points the
			// name at the last remaining list entry with that name, if any.
			if (NameHash[mapping.Name] == mapping) {
				NameHash.Remove(mapping.Name);
				// Another mapping of the same name is found by it again.
				foreach (MappingBase other in List)
					if (other.Name == mapping.Name)
						NameHash[other.Name] = other;
			}
		}
		#endregion
		protected override void OnClearComplete() {
			base.OnClearComplete();
			NameHash.Clear();
		}
	}
	#endregion
	#region CustomFieldMappingCollectionBase
	[TypeConverter(typeof(UniversalCollectionTypeConverter))]
	public class CustomFieldMappingCollectionBase : MappingCollection, IDataManagerProvider {
		DataManager dataManager;
		public CustomFieldMappingCollectionBase(DataManager dataManager) {
			this.dataManager = dataManager;
		}
		[DXDescription("DevExpress.XtraScheduler.CustomFieldMappingCollectionBase,Item")]
		public CustomFieldMappingBase this[int index] { get { return (CustomFieldMappingBase)base[index]; } }
		[DXDescription("DevExpress.XtraScheduler.CustomFieldMappingCollectionBase,Item")]
		public CustomFieldMappingBase this[string name] { get { return NameHash[name] as CustomFieldMappingBase; } }
		#region IDataManagerProvider Members
		DataManager IDataManagerProvider.DataManager { get { return dataManager; } }
		#endregion
		#region OnInsertComplete
		/// <summary>
		/// Runs after the base has entered the mapping into the name table, so later renames and
		/// DataManager lookups go through this collection.
		/// </summary>
		protected override void OnInsertComplete(int index, object value) {
			base.OnInsertComplete(index, value);
			CustomFieldMappingBase newMapping = value as CustomFieldMappingBase;
			newMapping.Changed += new EventHandler(OnMappingChanged);
			newMapping.DataManagerProvider = this;
		}
		#endregion
		protected override void OnRemoveComplete(int index, object value) {
			base.OnRemoveComplete(index, value);
			CustomFieldMappingBase removedMapping = value as CustomFieldMappingBase;
			removedMapping.Changed -= new EventHandler(OnMappingChanged);
		}
		#region OnClear
		protected override void OnClear() {
			// Items are read through this[i], so handlers are detached while the items are still
			// in the list.
			for (int i = Count - 1; i >= 0; i--)
				this[i].Changed -= new EventHandler(OnMappingChanged);
			base.OnClear();
		}
		#endregion
		/// <summary>
		/// Keys are copied first because removing from a Hashtable while enumerating its keys
		/// throws; every key for the sender is dropped and it is re-added under its current Name. A
		/// Member change re-adds it under the same name.
		/// </summary>
		void OnMappingChanged(object sender, EventArgs e) {
			// A renamed mapping is found under its new name only.
			foreach (object name in new ArrayList(NameHash.Keys))
				if (NameHash[name] == sender)
					NameHash.Remove(name);
			NameHash[((MappingBase)sender).Name] = sender;
			// Runs after re-keying, so a lookup made from it already finds the new name.
			OnCollectionChanged();
		}
		#region Add
		public int Add(CustomFieldMappingBase mapping) {
			return base.Add(mapping);
		}
		#endregion
	}
	#endregion
	#region AppointmentCustomFieldMappingCollection
	public class AppointmentCustomFieldMappingCollection : CustomFieldMappingCollectionBase {
		public AppointmentCustomFieldMappingCollection(AppointmentDataManager dataManager)
			: base(dataManager) {
		}
		[DXDescription("DevExpress.XtraScheduler.AppointmentCustomFieldMappingCollection,Item")]
		public new AppointmentCustomFieldMapping this[int index] { get { return (AppointmentCustomFieldMapping)base[index]; } }
		[DXDescription("DevExpress.XtraScheduler.AppointmentCustomFieldMappingCollection,Item")]
		public new AppointmentCustomFieldMapping this[string name] { get { return NameHash[name] as AppointmentCustomFieldMapping; } }
		#region Add
		public int Add(AppointmentCustomFieldMapping mapping) {
			return base.Add(mapping);
		}
		#endregion
	}
	#endregion
	#region ResourceCustomFieldMappingCollection
	public class ResourceCustomFieldMappingCollection : CustomFieldMappingCollectionBase {
		public ResourceCustomFieldMappingCollection(ResourceDataManager dataManager)
			: base(dataManager) {
		}
		public new ResourceCustomFieldMapping this[int index] { get { return (ResourceCustomFieldMapping)base[index]; } }
		public new ResourceCustomFieldMapping this[string name] { get { return NameHash[name] as ResourceCustomFieldMapping; } }
		#region Add
		public int Add(ResourceCustomFieldMapping mapping) {
			return base.Add(mapping);
		}
		#endregion
	}
	#endregion
	#region StringPropertyMapping
	public abstract class StringPropertyMapping : MappingBase {
		public override Type Type { get { return typeof(System.String); } }
		protected string ValueToString(object val) {
			// Convert.ToString also returns an empty string for null, so neither null nor DBNull
			// reaches the property.
			if (val is DBNull) return String.Empty;
			return Convert.ToString(val);
		}
	}
	#endregion
}
