namespace Ixnetra.Compression.Checksums
{
	/// <summary> Utilitary interface for performing Cyclic Redundancy Checks
	/// on streams of Data ( CRC32 uses a divisor of type X). 
	/// This could be used for many other Check Sum checks such as CRC16, CRC32.
	/// </summary>
	public interface IChecksum
	{
		/// <summary> Returns the data check sum calculated so far.</summary>
		long Value { get; }
	
		/// <summary>
		/// Resets the checksum to its initial value (different from the original value)
		/// </summary>
		/// 
		void Reset();
		/// <summary>
		/// Updates the current checksum with the specified byte.
		/// </summary>
		/// <param name="bval">The byte to use to update the checksum.</param>
		void Update(int bval);
		/// <summary>
		/// Updates the current checksum with the specified byte array.
		/// </summary>
		/// <param name="buffer">The Buffer used to calculate the checksum.</param>
		void Update(byte[] buffer);
		/// <summary>
		/// Updates the current checksum with the specified byte array (which is a subset of the buffer)
		/// </summary>
		/// <param name="buf">The input buffer to use to calculate the checksum.</param>
		/// <param name="off">The offset to start from.</param>
		/// <param name="len">The length to read from the offset</param>
		void Update(byte[] buf, int off, int len);
	}
}
