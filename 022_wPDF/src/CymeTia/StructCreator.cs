using System;
using System.Text;
using System.IO;

namespace CymeTia {
	/// <summary>
	/// Builds up data structures comprised of platform-native data types (like int, double)
	/// without any extraneous information.
	/// </summary>
	internal class StructCreator : MemoryStream{

		/// <summary>
		/// Get the contents of the structure created this far.
		/// </summary>
		public byte[] GetBytes(){
			// Length, not the capacity of the internal buffer, bounds the copy, so unused capacity
			// from growth is never returned and an empty stream gives an empty array.
			int len	= (int) this.Length;
			Array a = Array.CreateInstance (Type.GetType("System.Byte"),len);
			// GetBuffer exposes the live internal array; copying here keeps later appends from
			// altering a returned result.
			Array.Copy((byte[])this.GetBuffer(), a, len);
			byte[] b = a as byte[];
			return b;
		}


		/// <summary>
		/// Append a bool to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(bool Data){
			// BitConverter writes in the machine's byte order, so on a little-endian host an int 1
			// packs as 01 00 00 00 with no padding or alignment between fields.
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a char to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(char Data){
			// A char packs as its two UTF-16 bytes, unlike the string overload, which writes one
			// byte per character.
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a double to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(double Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a short to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(short Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a int to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(int Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a long to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(long Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a float to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(float Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a ushort to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(ushort Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a uint to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(uint Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append a ulong to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(ulong Data){
			byte[] len	= BitConverter.GetBytes(Data);
			this.Write(len, 0 , len.Length);
			return (int) (len.Length);
		}

		/// <summary>
		/// Append an ASCII string to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int Append(string Data){
			// A null string appends nothing and returns 0, the same as an empty string, so the
			// caller cannot tell the two apart from the buffer.
			if (Data != null) {
				ASCIIEncoding enc	= new ASCIIEncoding();
				byte[] len	= enc.GetBytes(Data);
				this.Write(len, 0 , len.Length);
				return (int) (len.Length);
			}else{
				return 0;
			}
		}

		/// <summary>
		/// Append a wide-character string to the structure.
		/// </summary>
		/// <returns>The number of bytes appended.</returns>
		public int AppendW(string Data){
			// Same null rule as the ASCII overload: nothing is written and 0 is returned.
			if (Data != null) {
				int tot = 0;
				// Each character goes through Append(char), so the result is twice the string
				// length, e.g. "ab" gives 4 bytes, again with no terminator.
				for (int i=0;i<Data.Length;i++){
					tot += Append(Data[i]);
				}
				return tot;
			}else{
				return 0;
			}
		}
	}
}
