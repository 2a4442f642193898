namespace Valvalin.OutLookExpress
{
    /// <summary>
    /// The contacts of the Windows Address Book, read again on each GetEnumerator.
    /// </summary>
    public class OutLookExpressContacts : IContacts
    {
        public IContactsEnumerator GetEnumerator()
        {
            OutLookExpressContactsEnumerator enumerator = new OutLookExpressContactsEnumerator();
            enumerator.EnumContacts();
            return enumerator;
        }
    }
}
