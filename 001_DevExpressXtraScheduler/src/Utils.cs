using System;
using System.ComponentModel;

namespace DevExpress.Utils.Serializing {
}

namespace DevExpress.Utils.Design {
	/// <summary>
	/// Shows an object's properties expanded in a property grid.
	/// </summary>
	public class UniversalTypeConverter : ExpandableObjectConverter {
	}
	/// <summary>
	/// Shows a collection in a property grid.
	/// </summary>
	public class UniversalCollectionTypeConverter : CollectionConverter {
	}
}

namespace DevExpress.XtraScheduler {
	/// <summary>
	/// The description of a member, named by its key.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	public class DXDescriptionAttribute : DescriptionAttribute {
		public DXDescriptionAttribute(string key)
			: base(key) {
		}
	}
}
