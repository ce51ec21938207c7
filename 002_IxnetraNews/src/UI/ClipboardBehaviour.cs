using System;
using System.Collections;

using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Olap.Helper;

namespace Ixnetra.News.UI
{
	/// <summary>
	/// Contains the information for the members to copy
	/// </summary>
	public class MemberListStruct
	{
		public ArrayList Members;
		public object Owner;
		public Dimension Dimension;
	}

	/// <summary>
	/// Manages the clipboard for information that is to be copied between news controls only
	/// </summary>
	public class ClipboardNews
	{
		/// <summary>
		/// These are parallel lists: the content at index i belongs to the type at index i. Each
		/// copy replaces both lists, so only one item is held.
		/// </summary>
		static ArrayList _clipboardContent = null;
		static ArrayList _clipboardContentType = null;

		private static void CopyTextToExternalClipboard(string text) 
		{
			System.Windows.Forms.Clipboard.SetDataObject(text, true);
		}

		public static void CopyMemberList(MemberListStruct list)
		{
			//Save Metadata in internal clipboard
			_clipboardContent = new System.Collections.ArrayList();
			_clipboardContent.Add(list);
			_clipboardContentType = new System.Collections.ArrayList();
			_clipboardContentType.Add(ClipboardContentType.MemberList);

			// The capacity is only a starting size; the builder grows as names are appended.
			System.Text.StringBuilder range = new System.Text.StringBuilder(Math.Max(list.Members.Count - 1, 0));
			for (int i = 0; i < list.Members.Count; i++)
			{
				// Every member must be a Member or the cast throws. Each name ends with CRLF,
				// including the last.
				range.Append(((Member)list.Members[i]).Name + "\r\n");
			}

			//Copy text to external clipboard
			CopyTextToExternalClipboard(range.ToString());
		}

		/// <summary>
		/// Determines if there is a a given type of information in the clipboard
		/// </summary>
		/// <param name="type">type identifies the type of information to test for</param>
		/// <returns>Whether there is any data in the clipboard of the given type</returns>
		public static bool IsClipboardTypeAvailableToPaste(ClipboardContentType type)
		{
			// Created lazily so a check before any copy returns false instead of throwing.
			if (_clipboardContentType == null)
				_clipboardContentType = new System.Collections.ArrayList();

			return (_clipboardContentType.Contains(type));
		}

		/// <summary>
		/// Get the content of the clipboard
		/// </summary>
		/// <param name="type">type identifies the type of information to be retrieved</param>
		/// <returns>The content of the given type, or null if there is none</returns>
		public static object GetClipboardContentByType(ClipboardContentType type)
		{
			if (type == ClipboardContentType.None)
				return null;

			if (_clipboardContentType == null)
				_clipboardContentType = new System.Collections.ArrayList();

			// The index is also valid in the content list because both lists are filled together.
			int i = _clipboardContentType.IndexOf(type);
			if (i >= 0)
				return _clipboardContent[i];
			return null;
		}


	}
}
