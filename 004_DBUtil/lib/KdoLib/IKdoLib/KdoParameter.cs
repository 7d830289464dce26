namespace Galtarix.IKdoLib
{
	/// <summary>One parameter of a KdoCommand; after Execute, Value holds what the procedure returned in it.</summary>
	public class KdoParameter
	{
		public string Name { get; set; }
		public object Value { get; set; }
		public int Length { get; set; }
		public ParameterType Type { get; set; }
	}
}
