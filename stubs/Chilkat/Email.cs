// Stand-in for the Chilkat library, which no registry serves: only the members that this
// project's code calls.
namespace Chilkat
{
    public class Email
    {
    }
}
