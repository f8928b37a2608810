using System;

namespace TeldaLor.PcLink.Exceptions
{    
    /// <summary>
    /// Exception when argument have problem
    /// </summary>
    public class ParameterException : Exception
    {
        public ParameterException()
        {
        }

        public ParameterException(String message)
            : base(message)
        {
        }
    }    
}
