/*
 * Names two library editions, end user and engineer, as an enum.
 */
namespace TeldaLor.PcLink.Config
{
    enum PcLinkLibVer
    {
        EndUser,
        Engineer
    }
}
