/*
 * Exposes one public static integer, starting at zero, that code can read and write without
 * creating an instance.
 */
namespace UnsafeAsm
{
	public class SharedState
	{
		public SharedState()
		{
		}
	
		/// <summary>
		/// Every instance and caller sees this one value, and any writer can change it.
		/// </summary>
		public static int somevar = 0;
	}
}
