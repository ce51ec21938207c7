/*
 * Shared UI declarations. They cover clipboard content kinds and chart/table control types. They
 * also include interfaces for back/forward navigation, position-indexed OLAP cube lists, option
 * handling, progress reporting that can be told its worker Thread, and views that react to
 * control-type or drill changes.
 */
using System.Threading;

namespace Ixnetra.News.UI
{
	public enum ClipboardContentType
	{
		Unknown,
		MemberList,
		None
	}

	public enum ControlType
	{
		None	= 0,
		Chart	= 1,
		Table	= 2,
		/// <summary>
		/// Both is its own bit, 4, so Chart | Table (3) does not equal Both.
		/// </summary>
		Both	= 4
	}

	public interface INavigatable
	{
		bool CanBack { get; }
		bool CanForward { get; }
	}

	public interface IOlapCubesEnumeratable
	{
		int OlapCubeCount { get; }
		void AddOlapCube(Ixnetra.News.Entities.OlapCube cube);
		void RemoveOlapCube(int n);
		void ReConnect();
		Ixnetra.News.Entities.OlapCube GetOlapCube(int n);
		void ReplaceOlapCube(int n, Ixnetra.News.Entities.OlapCube newCube);
	}

	public interface IOptionable
	{
		void ShowOptions();
		void ResetCredentials();
		void RefreshContent();
	}

	public interface IProgressCallback
	{
		void Begin(int minimum, int maximum);
		void Begin();
		void SetRange(int minimum, int maximum);
		void RedimRange(int minimum, int maximum);
		void SetText(string text);
		void StepTo(int val);
		void Increment(int val);
		bool IsAborting { get; }
		void End();
		void SetWorkingThread(Thread thread);
	}

	public interface ISplittable
	{
		void ViewTypeChanged(ControlType ct);
		void ShowDrillChanged(bool state);
	}
}
