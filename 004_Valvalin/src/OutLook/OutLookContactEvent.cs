/*
 * Subclasses receive Outlook contacts one at a time through OnContact.
 */
namespace Valvalin.OutLook
{
    public abstract class OutLookContactEvent
    {
        public abstract void OnContact(OutLookContactInfo contact);
    }
}
