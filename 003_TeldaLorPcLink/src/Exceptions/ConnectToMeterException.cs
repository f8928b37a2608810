/*
 * Plain exception type adding nothing beyond the two base constructors.
 */
namespace TeldaLor.PcLink.Exceptions 
{
	public class ConnectToMeterException : System.Exception
	{
		public  ConnectToMeterException() : base() {}
		public  ConnectToMeterException(string message) : base(message) {}
	}
}
