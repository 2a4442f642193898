/*
 * Holds the Id mapping name that resource mappings list as required.
 */
namespace DevExpress.XtraScheduler.Native {
	#region RequiredMappingSR
	public sealed class RequiredMappingSR {
#pragma warning disable 1591
		public const string Id = "Id";
#pragma warning restore 1591
	}
	#endregion
}
