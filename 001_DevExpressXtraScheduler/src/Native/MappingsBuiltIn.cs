/*
 * Built-in mappings that tie fixed-name resource and appointment properties to data values. Each
 * has a constant Name whose setter ignores assignments, and each write turns DBNull from the data
 * source into an empty, false or zero value.
 */
using System;
using System.Drawing;
using DevExpress.XtraScheduler;
using DevExpress.XtraScheduler.Native;

namespace DevExpress.XtraScheduler.Native {
	#region ResourceCaptionMapping
	public class ResourceCaptionMapping : StringPropertyMapping {
		#region ResourceCaptionMapping
		public ResourceCaptionMapping() {
		}
		#endregion
		/// <summary>
		/// Because MappingBase copies Name into Member at construction, Member defaults to
		/// "Caption".
		/// </summary>
		public override string Name { get { return "Caption"; } set { } }
		protected override object GetValueCore(PersistentObject obj) { return ((Resource)obj).Caption; }
		protected override void SetValueCore(PersistentObject obj, object val) { ((Resource)obj).Caption = ValueToString(val); }
	}
	#endregion
	#region ResourceColorMapping
	public class ResourceColorMapping : MappingBase {
		#region ResourceColorMapping
		public ResourceColorMapping() {
		}
		#endregion
		public override string Name { get { return "Color"; } set { } }
		public override Type Type { get { return typeof(Color); } }
		/// <summary>
		/// The OLE colour integer that SetValueCore reads; Color.Empty gives DBNull.
		/// </summary>
		protected override object GetValueCore(PersistentObject obj) {
			Color color = ((Resource)obj).Color;
			// For example Color.Red becomes 255, since OLE colours keep red in the low byte.
			return color.IsEmpty ? (object)DBNull.Value : ColorTranslator.ToOle(color);
		}
		/// <summary>
		/// Reverses GetValueCore; values pass through Convert.ToInt32, so a numeric string such as
		/// "255" also works.
		/// </summary>
		protected override void SetValueCore(PersistentObject obj, object val) {
			((Resource)obj).Color = val is DBNull ? Color.Empty : ColorTranslator.FromOle(Convert.ToInt32(val));
		}
	}
	#endregion
	#region ResourceIdMapping
	public class ResourceIdMapping : MappingBase {
		#region ResourceIdMapping
		public ResourceIdMapping() {
		}
		#endregion
		public override string Name { get { return "Id"; } set { } }
		public override Type Type { get { return typeof(object); } }
		protected override object GetValueCore(PersistentObject obj) { return ((Resource)obj).Id; }
		/// <summary>
		/// The raw value goes to SetId unconverted, matching Type object.
		/// </summary>
		protected override void SetValueCore(PersistentObject obj, object val) { ((Resource)obj).SetId(val); }
	}
	#endregion
	#region AppointmentAllDayMapping
	public class AppointmentAllDayMapping : MappingBase {
		public override string Name { get { return "AllDay"; } set { } }
		public override Type Type { get { return typeof(System.Boolean); } }
		protected override object GetValueCore(PersistentObject obj) { return ((Appointment)obj).AllDay; }
		/// <summary>
		/// DBNull and null both give false; other values go through Convert.ToBoolean, so the
		/// string "True" also works.
		/// </summary>
		protected override void SetValueCore(PersistentObject obj, object val) {
			((Appointment)obj).AllDay = !(val is DBNull) && Convert.ToBoolean(val);
		}
	}
	#endregion
	#region AppointmentStatusMapping
	public class AppointmentStatusMapping : MappingBase {
		public override string Name { get { return "Status"; } set { } }
		public override Type Type { get { return typeof(System.Int32); } }
		protected override object GetValueCore(PersistentObject obj) { return ((Appointment)obj).StatusId; }
		/// <summary>
		/// An unconvertible value throws before the assignment, which SetValue swallows, leaving
		/// StatusId unchanged.
		/// </summary>
		protected override void SetValueCore(PersistentObject obj, object val) {
			((Appointment)obj).StatusId = val is DBNull ? 0 : Convert.ToInt32(val);
		}
	}
	#endregion
}
