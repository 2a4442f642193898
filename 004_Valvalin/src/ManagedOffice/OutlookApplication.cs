/*
 * Creates an Outlook Application object through COMWrapper and casts the result to Application.
 */
using ManagedOffice;

namespace ManagedOffice
{
    public class OutlookApplication
    {
        public static Application Create()
        {
            return (Application)COMWrapper.CreateInstance(typeof(Application));
        }
    }
}
