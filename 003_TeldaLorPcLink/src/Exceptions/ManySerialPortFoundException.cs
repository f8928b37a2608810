/*
 * Plain exception type passing an optional message to System.Exception, nothing else.
 */
namespace TeldaLor.PcLink.Exceptions {
    public class ManySerialPortFoundException : System.Exception {
        public ManySerialPortFoundException() : base() { }
        public ManySerialPortFoundException(string message) : base(message) { }
    }
}
