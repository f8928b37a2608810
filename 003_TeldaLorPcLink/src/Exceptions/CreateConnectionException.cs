/*
 * Exception with a caller-given message; ConnectionParamUtil skips a port's remaining rates on it.
 */
namespace TeldaLor.PcLink.Exceptions
{
    public class CreateConnectionException : System.Exception
    {
        public CreateConnectionException(string message) : base(message) { }
    }
}
