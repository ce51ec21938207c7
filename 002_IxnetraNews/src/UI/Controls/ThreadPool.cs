using System;
using System.Collections;
using System.Threading;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Generic ThreadCancel Exception
	/// </summary>
	[Serializable]
	public class ThreadCancelException : System.Exception
	{
		public ThreadCancelException() 
		{
			;
		}
	}

	/// <summary>
	/// Single Thread Pool manager. 
	/// 
	/// Only One thread is used.
	/// </summary>
	public class ThreadPool
	{
		/// <summary>
		/// Thread List
		/// </summary>
		private ArrayList	_threads	= new ArrayList();
				
		/// <summary>
		/// Max number of threads kept in the list.
		/// </summary>
		private int			_maxThreads	= 10;

		public ThreadPool()
		{
		}

		#region Properties
		/// <summary>
		/// Max number of threads kept in the list.
		/// </summary>
		private int MaxThreads 
		{
			get { return _maxThreads; }
		}
		#endregion

		/// <summary>
		/// Initialize a new thread.
		/// 
		/// The current running thread will be aborted.
		/// </summary>
		/// <param name="start"></param>
		public void InitializeNewThread(ThreadStart start)
		{
			//Abort the current thread.
			if ( this.CurrentThread != null )
			{
				// Only a live thread is aborted; a thread that was never started or has finished
				// is left in the list.
				if ( this.CurrentThread.IsAlive )
				{
					this.CurrentThread.Abort();
				}
			}

			// The list is emptied once it reaches ten entries; the dropped threads are not aborted
			// here.
			if ( this._threads.Count == this._maxThreads ) 
			{
				this._threads.Clear();
			}
				
			// The new thread is created but not started; the caller starts it through
			// CurrentThread.
			Thread thread = new Thread(start);
			this._threads.Add(thread);
		}
		
		/// <summary>
		/// Current Running Thread
		/// </summary>
		public Thread CurrentThread
		{
			get
			{ 
				if ( _threads.Count == 0 )
				{
					return null;
				}

				// The last thread added is the current one.
				return (Thread) _threads[_threads.Count -1]; 
			}
		}

		/// <summary>
		/// Clear all Threads
		/// </summary>
		public void Clear()
		{
			// abort all threads
			for ( int i = 0; i < this._threads.Count; i++ )
			{
				((Thread) this._threads[i]).Abort();
			}
			
			//clear list.
			this._threads.Clear();
		}
	}
}
