/*
 * Exception type carrying only the fixed message "meter command error".
 */
namespace TeldaLor.PcLink.Exceptions
{
    public class MeterCommandException : System.Exception
    {
        public MeterCommandException() : base("meter command error") { }
    }
}
