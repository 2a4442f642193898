/*
 * Carries one contact's first name, last name and email address as event data; the constructor
 * stores the three strings and the read-only properties return them unchanged.
 */
using System;

namespace Valvalin.Common
{
    public class ContactEventArgs : EventArgs
    {
        private string firstName;
        private string lastName;
        private string emailAddress;

        public ContactEventArgs(string fname, string lname, string email)
        {
            firstName = fname;
            lastName = lname;
            emailAddress = email;
        }

        public string FirstName
        {
            get { return firstName; }
        }

        public string LastName
        {
            get { return lastName; }
        }

        public string EmailAddress
        {
            get { return emailAddress; }
        }
    }
}
