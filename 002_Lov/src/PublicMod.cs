/*
 * Holds shared static strings; NBt passes Cid when looking up user names.
 */
namespace Lov
{
	public static class PublicMod
	{
		public static string Cs;
		public static string Cid;
	}
}
