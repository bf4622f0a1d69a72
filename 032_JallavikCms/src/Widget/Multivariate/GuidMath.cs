using System;

namespace Jallavik.Cms.Widget.Multivariate
{
	/// <summary>
	/// Provides heuristic functionality for dealing with GUIDs
	/// </summary>
	public class GuidMath
	{
		/// <summary>
		/// Given two GUIDs, XOR their values and respond with the combined hash.
		/// Obviously, XOR is reversible, so given the result and one of the GUID contributors
		/// this provides the token of the other;
		/// 
		/// eg: A = G ° B
		///		A ° G = B
		///		A ° B = G
		/// </summary>
		/// <param name="a"></param>
		/// <param name="b"></param>
		public static Guid Xor(Guid a, Guid b)
		{
			byte[] lhr = a.ToByteArray();
			byte[] rhr = b.ToByteArray();

			// Both GUIDs are always 16 bytes, so indexing rhr with lhr's length stays in range.
			byte[] rsl = new byte[lhr.Length];

			for (int i = 0; i < lhr.Length; i++)
				rsl[i] = (byte)(lhr[i] ^ rhr[i]);

			// XOR with the same GUID gives Guid.Empty, and XOR with Guid.Empty returns the other
			// GUID unchanged.
			return new Guid(rsl);
		}
	}
}
