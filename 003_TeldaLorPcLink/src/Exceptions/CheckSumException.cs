/*
 * Exception type carrying only the fixed message "checksum error".
 */
namespace TeldaLor.PcLink.Exceptions
{
    public class CheckSumException : System.Exception
    {
        public CheckSumException() : base("checksum error") { }
    }
}
