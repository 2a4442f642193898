using System.Collections.ObjectModel;
using System.Drawing;

namespace DevExpress.XtraScheduler {
	#region AppointmentLabel, AppointmentStatus
	public class AppointmentLabel {
		public AppointmentLabel(Color color, string displayName) {
			Color = color;
			DisplayName = displayName;
		}
		public Color Color { get; set; }
		public string DisplayName { get; set; }
	}
	public class AppointmentStatus : AppointmentLabel {
		public AppointmentStatus(Color color, string displayName)
			: base(color, displayName) {
		}
	}
	#endregion
	#region AppointmentLabelCollectionBase
	/// <summary>
	/// A list that starts with its defaults; HasDefaultContent tells whether it still holds them.
	/// </summary>
	public abstract class AppointmentLabelCollectionBase<T> : Collection<T> where T : AppointmentLabel {
		protected AppointmentLabelCollectionBase() {
			LoadDefaults();
		}
		protected abstract T[] CreateDefaults();
		public void LoadDefaults() {
			Clear();
			foreach (T item in CreateDefaults())
				Add(item);
		}
		public bool HasDefaultContent() {
			T[] defaults = CreateDefaults();
			if (Count != defaults.Length)
				return false;
			for (int i = 0; i < Count; i++)
				if (this[i].Color != defaults[i].Color || this[i].DisplayName != defaults[i].DisplayName)
					return false;
			return true;
		}
	}
	#endregion
	public class AppointmentLabelCollection : AppointmentLabelCollectionBase<AppointmentLabel> {
		protected override AppointmentLabel[] CreateDefaults() {
			return new AppointmentLabel[] {
				new AppointmentLabel(Color.White, "None"),
				new AppointmentLabel(Color.Salmon, "Important"),
				new AppointmentLabel(Color.LightBlue, "Business"),
				new AppointmentLabel(Color.LightGreen, "Personal") };
		}
	}
	public class AppointmentStatusCollection : AppointmentLabelCollectionBase<AppointmentStatus> {
		protected override AppointmentStatus[] CreateDefaults() {
			return new AppointmentStatus[] {
				new AppointmentStatus(Color.White, "Free"),
				new AppointmentStatus(Color.SkyBlue, "Tentative"),
				new AppointmentStatus(Color.Blue, "Busy"),
				new AppointmentStatus(Color.Purple, "Out Of Office") };
		}
	}
}
