using ManagedOffice;
using Valvalin.Common;

namespace Valvalin
{
    /// <summary>
    /// Represents the application that provides the services that can be imported for migration.
    /// </summary>
    public abstract class ClientBuilder
    {
        /// <summary>
        /// Processes the clients object and imports the service it has to the appropriate place.
        /// </summary>
        public abstract void Process();

    }
}
