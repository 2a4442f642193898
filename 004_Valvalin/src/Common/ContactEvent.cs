/*
 * Abstract callback whose subclasses implement OnContact to receive a contact item, typed only as
 * object.
 */
namespace Valvalin.Common
{
	/// <summary>
	/// ContactEvent
	/// </summary>
	public abstract class ContactEvent
	{
		protected ContactEvent()
		{
		}
		
		public abstract void OnContact(object item);
	}
}
