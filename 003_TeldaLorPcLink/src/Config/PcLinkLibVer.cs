using System.Xml.Schema;
using System.Xml.Serialization;
using System.Xml.XPath;


using System.Security.Cryptography;

namespace TeldaLor.PcLink.Config
{
    enum PcLinkLibVer
    {
        EndUser,
        Engineer
    }
}
