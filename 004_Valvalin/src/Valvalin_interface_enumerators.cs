/*
 * Declares one enumerator contract per collection, each with a typed Current, MoveNext and Reset,
 * which is the shape foreach needs. Loops over IFolders, IMessages and the rest therefore yield
 * typed items without casts, and Reset is declared for restarting a walk.
 */
namespace Valvalin
{
	////////////////////////////////////////////////////////////////////////////////
	////
	////	BASE CLASS INTERFACE ENUMERATORS
	////
	////////////////////////////////////////////////////////////////////////////////

	public interface IFoldersEnumerator
	{
		IFolder Current { get; }
		bool MoveNext();
		void Reset();
	}

	public interface IMessagesEnumerator
	{
		IMessage Current { get; }
		bool MoveNext();
		void Reset();
	}

	public interface IContactsEnumerator
	{
		IContact Current { get; }
		bool MoveNext();
		void Reset();
	}

	public interface IAccountsEnumerator
	{
		IAccount Current { get; }
		bool MoveNext();
		void Reset();
	}

	public interface IDistListsEnumerator
	{
		IDistList Current { get; }
		bool MoveNext();
		void Reset();
	}

	public interface IAppointmentsEnumerator
	{
		IAppointment Current { get; }
		bool MoveNext();
		void Reset();
	}
}
