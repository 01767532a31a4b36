/*
 * Registry root keys, valued as the Windows predefined root handles.
 */
namespace PDACommon
{
	internal enum RootKeys : uint
	{
		ClassesRoot = 0x80000000u,
		/// <summary>
		/// Implicitly 0x80000001, one above ClassesRoot.
		/// </summary>
		CurrentUser,
		LocalMachine = 0x80000002u,
		Users = 0x80000003u
	}
}
