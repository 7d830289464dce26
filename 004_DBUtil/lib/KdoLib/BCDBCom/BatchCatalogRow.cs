namespace BCDBCom
{
	/// <summary>One row of the batch catalog as BatchCatDbClientRtc.GetBatches hands it out.</summary>
	public class BatchCatalogRow
	{
		public int ExternalBatchID { get; set; }
		public string BatchName { get; set; }
		public string ClassName { get; set; }
		public int ProcessID { get; set; }
		public int State { get; set; }
	}
}
