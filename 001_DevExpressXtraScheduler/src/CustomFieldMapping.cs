/*
 * Maps named custom fields of resources and appointments to data source members. Each mapping
 * reads and writes the CustomFields entry keyed by its Name on the cast object. It fires its
 * internal Changed event when Name or Member gets a different value. A collection that holds the
 * mapping subscribes to Changed and becomes its DataManagerProvider, so the mapping then reports
 * that collection's DataManager.
 */
using System;
using System.ComponentModel;
using DevExpress.Utils.Design;
using DevExpress.XtraScheduler;
using DevExpress.XtraScheduler.Data;

namespace DevExpress.XtraScheduler {
	#region CustomFieldMappingBase
	[TypeConverter(typeof(UniversalTypeConverter))]
	public abstract class CustomFieldMappingBase : MappingBase, IDataManagerProvider {
		/// <summary>
		/// Initialised before the base constructor runs, so MappingBase copies this empty name into
		/// Member.
		/// </summary>
		string name = String.Empty;
		IDataManagerProvider dataManagerProvider;
		EventHandler onChanged;
		internal event EventHandler Changed { add { onChanged += value; } remove { onChanged -= value; } }
		internal void RaiseChanged() {
			if (onChanged != null)
				onChanged(this, EventArgs.Empty);
		}
		#region CustomFieldMappingBase
		protected CustomFieldMappingBase() {
		}
		/// <summary>
		/// Member is set through the property, so it raises Changed, though no handler can be
		/// attached yet at construction.
		/// </summary>
		protected CustomFieldMappingBase(string name, string member) {
			this.name = name;
			this.Member = member;
		}
		#endregion
		[DXDescription("DevExpress.XtraScheduler.CustomFieldMappingBase,Name"), DefaultValue("")]
		public override string Name {
			get { return name; }
			set {
				// Equal values return early, so Changed fires only on a real change and an owning
				// collection does not re-key its name table needlessly.
				if (name == value)
					return;
				name = value;
				RaiseChanged();
			}
		}
		[DXDescription("DevExpress.XtraScheduler.CustomFieldMappingBase,Type")]
		public override Type Type { get { return typeof(object); } }
		[DXDescription("DevExpress.XtraScheduler.CustomFieldMappingBase,Member"), DefaultValue(""), TypeConverter("DevExpress.XtraScheduler.Design.ColumnNameConverter,DevExpress.XtraScheduler.v6.1.Design")]
		public override string Member {
			get { return base.Member; }
			set {
				if (base.Member == value)
					return;
				base.Member = value;
				RaiseChanged();
			}
		}
		#region IDataManagerProvider
		internal IDataManagerProvider DataManagerProvider { get { return dataManagerProvider; } set { dataManagerProvider = value; } }
		/// <summary>
		/// Null until a collection assigns itself as the provider.
		/// </summary>
		DataManager IDataManagerProvider.DataManager {
			get {
				if (dataManagerProvider == null)
					return null;
				return dataManagerProvider.DataManager;
			}
		}
		#endregion
	}
	#endregion
	#region ResourceCustomFieldMapping
	public class ResourceCustomFieldMapping : CustomFieldMappingBase {
		#region ResourceCustomFieldMapping
		public ResourceCustomFieldMapping() {
		}
		public ResourceCustomFieldMapping(string name, string member)
			: base(name, member) {
		}
		#endregion
		protected override object GetValueCore(PersistentObject obj) {
			// Unchecked cast: a non-Resource object throws here, which GetValue turns into null.
			return ((Resource)obj).CustomFields[Name];
		}
		protected override void SetValueCore(PersistentObject obj, object val) {
			((Resource)obj).CustomFields[Name] = val;
		}
	}
	#endregion
	#region AppointmentCustomFieldMapping
	public class AppointmentCustomFieldMapping : CustomFieldMappingBase {
		#region AppointmentCustomFieldMapping
		public AppointmentCustomFieldMapping() {
		}
		public AppointmentCustomFieldMapping(string name, string member)
			: base(name, member) {
		}
		#endregion
		protected override object GetValueCore(PersistentObject obj) {
			return ((Appointment)obj).CustomFields[Name];
		}
		protected override void SetValueCore(PersistentObject obj, object val) {
			((Appointment)obj).CustomFields[Name] = val;
		}
	}
	#endregion
}
