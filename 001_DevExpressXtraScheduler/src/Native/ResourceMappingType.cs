namespace DevExpress.XtraScheduler.Native {
	public enum ResourceMappingType { Id, Caption, Color }
}
