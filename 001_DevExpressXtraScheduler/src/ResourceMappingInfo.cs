/*
 * Holds the data source member names chosen for a resource's Id, Caption and Color, and turns them
 * into mapping objects. Each property setter raises Changed only when the value differs.
 * CreateMemberHash picks either the user's names or fixed defaults, and CreateMappingsCore reads
 * that hash to build one mapping per field in Id, Caption, Color order.
 */
using System;
using System.ComponentModel;
using System.Collections;
using DevExpress.XtraScheduler.Data;
using DevExpress.XtraScheduler.Native;

namespace DevExpress.XtraScheduler {
	#region ResourceMappingInfo
	public class ResourceMappingInfo : MappingInfoBase {
		string id = String.Empty, caption = String.Empty, color = String.Empty;
		[TypeConverter("DevExpress.XtraScheduler.Design.ColumnNameConverter,DevExpress.XtraScheduler.v6.1.Design"), DXDescription("DevExpress.XtraScheduler.ResourceMappingInfo,Id"), DefaultValue("")]
		public string Id {
			get { return id; }
			set {
				if (id == value)
					return;
				id = value;
				RaiseChanged();
			}
		}
		[TypeConverter("DevExpress.XtraScheduler.Design.ColumnNameConverter,DevExpress.XtraScheduler.v6.1.Design"), DXDescription("DevExpress.XtraScheduler.ResourceMappingInfo,Caption"), DefaultValue("")]
		public string Caption {
			get { return caption; }
			set {
				if (caption == value)
					return;
				caption = value;
				RaiseChanged();
			}
		}
		[DefaultValue(""), TypeConverter("DevExpress.XtraScheduler.Design.ColumnNameConverter,DevExpress.XtraScheduler.v6.1.Design"), DXDescription("DevExpress.XtraScheduler.ResourceMappingInfo,Color")]
		public string Color {
			get { return color; }
			set {
				if (color == value)
					return;
				color = value;
				RaiseChanged();
			}
		}
		public ResourceMappingInfo(ResourceDataManager dataManager)
			: base(dataManager) {
		}
		#region CreateMapping
		MappingBase CreateMapping(ResourceMappingType type) {
			switch (type) {
				case ResourceMappingType.Caption:
					return new ResourceCaptionMapping();
				case ResourceMappingType.Color:
					return new ResourceColorMapping();
				case ResourceMappingType.Id:
					return new ResourceIdMapping();
			}
			// Any other enum value yields null, which AddResourceMapping passes on to AddMapping
			// as is.
			return null;
		}
		#endregion
		#region GetRequiredMappingNames
		public override string[] GetRequiredMappingNames() {
			// Only Id is required; Caption and Color are optional here.
			return new string[] { Native.RequiredMappingSR.Id };
		}
		#endregion
		#region CreateMemberHash
		protected internal override Hashtable CreateMemberHash(bool useDefault) {
			Hashtable result = new Hashtable();
			// With useDefault the names equal the built-in mappings' fixed Names, e.g. Caption
			// maps to member "Caption"; otherwise the properties are used, empty unless set.
			result[ResourceMappingType.Id] = useDefault ? Native.RequiredMappingSR.Id : Id;
			result[ResourceMappingType.Caption] = useDefault ? "Caption" : Caption;
			result[ResourceMappingType.Color] = useDefault ? "Color" : Color;
			return result;
		}
		#endregion
		#region CreateMappingsCore
		protected internal override ICollection CreateMappingsCore(Hashtable memberHash) {
			ArrayList result = new ArrayList();
			// A missing hash entry reads as null and becomes an empty string through
			// Convert.ToString.
			AddResourceMapping(result, ResourceMappingType.Id, memberHash[ResourceMappingType.Id]);
			AddResourceMapping(result, ResourceMappingType.Caption, memberHash[ResourceMappingType.Caption]);
			AddResourceMapping(result, ResourceMappingType.Color, memberHash[ResourceMappingType.Color]);
			return result;
		}
		void AddResourceMapping(ArrayList target, ResourceMappingType type, object member) {
			AddMapping(target, CreateMapping(type), Convert.ToString(member));
		}
		#endregion
	}
	#endregion
}
