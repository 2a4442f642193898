using System;
using System.Collections;

namespace DevExpress.XtraScheduler {
	/// <summary>
	/// A CollectionBase that raises CollectionChanged after each insert, remove and clear, and
	/// whenever a derived collection calls OnCollectionChanged.
	/// </summary>
	public class NotificationCollection : CollectionBase {
		public event EventHandler CollectionChanged;
		protected virtual void OnCollectionChanged() {
			if (CollectionChanged != null)
				CollectionChanged(this, EventArgs.Empty);
		}
		protected override void OnInsertComplete(int index, object value) {
			base.OnInsertComplete(index, value);
			OnCollectionChanged();
		}
		protected override void OnRemoveComplete(int index, object value) {
			base.OnRemoveComplete(index, value);
			OnCollectionChanged();
		}
		protected override void OnClearComplete() {
			base.OnClearComplete();
			OnCollectionChanged();
		}
	}
}
