/*
 * Exposes an Outlook session's distribution lists as an enumerable: SetSession must be called
 * first, and every GetEnumerator call builds a fresh enumerator that gathers the lists
 * immediately.
 */
using ManagedOffice;

namespace Valvalin.OutLook
{
    public class OutLookDistributionLists : IDistLists
    {
        Application session;

        public OutLookDistributionLists()
        {
        }

        public void SetSession(Application app)
        {
            session = app;
        }

        #region IDistLists Members

        public IDistListsEnumerator GetEnumerator()
        {
            OutLookDistributionListsEnumerator em = new OutLookDistributionListsEnumerator();
            em.EnumDistributionLists(session);
            return em;
        }

        #endregion
    }
}
