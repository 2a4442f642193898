/*
 * Abstract callback whose subclasses implement OnAccount to receive an OutLookAccountInfo.
 */
namespace Valvalin.OutLook
{
	/// <summary>
	/// OutLookAccountEvent
	/// </summary>
	public abstract class OutLookAccountEvent
	{
		protected OutLookAccountEvent()
		{
		}
		
		public abstract void OnAccount(OutLookAccountInfo info);
	}
}
