/*
 * Downloads a client version, or one component of it, from the server through remote
 * "Deployment.*" rules and writes the files into a local folder while a progress form shows how
 * far it has got. Get picks one of two fetch paths. It then unregisters old assemblies from the
 * cache, rebuilds the folder for a full download, and writes each file. The fetched list is flat
 * pairs: a file name at each even index and its bytes at the next odd index. ReceivedCallback
 * drives the progress bar for both fetch paths, and _basicDisplay keeps the kilobyte text off
 * during the synchronous path.
 */
using System.IO;
using Ixnetra.News.Client;
using System.Reflection;

namespace Ixnetra.News
{
	/// <summary>
	/// Summary description for GetVersionPartToFolder.
	/// </summary>
	public class GetVersionPartToFolder
	{
		/// <summary>
		/// Created in Get before any fetch starts, because ReceivedCallback reads and updates it.
		/// </summary>
		private frmProgress progress = null;
		/// <summary>
		/// True only while GetFilesSyncronically runs, so ReceivedCallback moves the bar but leaves
		/// the label text alone.
		/// </summary>
		private bool _basicDisplay = false;

		private string GetLabel(string label)
		{
			try
			{
				return Ixnetra.Remoter.Rules.Call("Deployment.GetLabel", label).ToString();
			}
			catch
			{
				return label;
			}
		}

		public void Get(string path, string[] versionInfo, object modComponent)
		{
			// A null component means a full client download into a folder that is cleared and
			// recreated. A non-null component is installed into the existing folder.
			bool full = modComponent == null;
			bool exists = Directory.Exists(path);
			string textoPresentacion;
			if (full) 
				if (exists) textoPresentacion = this.GetLabel("LBL_UPDATING") + "...";	else textoPresentacion = this.GetLabel("LBL_DOWNLOADING") + "...";
			else 
				textoPresentacion = this.GetLabel("LBL_COMPONENT_INSTALL") + "...";
			progress = new frmProgress();
			progress.lblText.Text = textoPresentacion;
			progress.lblText.SelectionLength = 0;
			progress.lblText.Refresh();
			progress.progressBar1.Value = 5;
			progress.Show();
			progress.progressBar1.Focus();
			progress.Refresh();			
			progress.lblText.Text = " " + textoPresentacion;
			progress.lblText.Refresh();
			// Pumps pending window messages so the form paints before the blocking remote call.
			System.Windows.Forms.Application.DoEvents();			
			bool winNT = System.Environment.OSVersion.Platform == System.PlatformID.Win32NT;
			object[] l;
			try
			{
				// On Win32NT, or for a component, one remote call returns the whole list and
				// reports progress through the registered notification. Otherwise the files are
				// fetched one by one.
				if (winNT || !full)
				{
					Ixnetra.Remoter.ActiveNotification.Set(new Ixnetra.Remoter.BytesReceived(this.ReceivedCallback));
					if (full)
						l = (object[]) Ixnetra.Remoter.Rules.Call("Deployment.GetClient");
					else
						l = (object[]) Ixnetra.Remoter.Rules.Call("Deployment.GetClientComponent", modComponent);
				}
				else
				{
					l = this.GetFilesSyncronically(modComponent);
				}
			}
			catch (System.Exception e)
			{
				throw e;
			}
			finally
			{
				// Runs on success and on failure, so no notification stays registered and the form
				// never stays visible.
				Ixnetra.Remoter.ActiveNotification.Clear();
				progress.Hide();
			}
			if(exists)
			{
				// Before files are replaced, each existing file with content is removed from the
				// assembly cache by its full name. Paths containing "wpdfcontrol" or ".dat" are
				// skipped, and any error in this loop is ignored.
				try
				{
					for (int i=0; i<l.Length; i+=2)
					{
						if (l[i+1] != null)
						{
							string fullPath = GetFilePath(path, l[i].ToString());
							if(File.Exists(fullPath))
								if(fullPath.ToLower().IndexOf("wpdfcontrol")==-1 && fullPath.ToLower().IndexOf(".dat")==-1)
								{
									AssemblyName an = AssemblyName.GetAssemblyName(fullPath);
									Fenlefen.News.Client.FusionInstall.RemoveAssemblyFromCache(an.FullName);
								}
						}
					}
				}
				catch
				{
				}
				try
				{
					// Only a full download deletes the whole folder. A failure is reported with
					// the localized ERR_COULD_NOT_DELETE text.
					if (full)
						Directory.Delete(path, true);
				}
				catch
				{
					throw new System.Exception(GetLabel("ERR_COULD_NOT_DELETE"));
				}
			}
			
			try
			{
				if (full)
					Directory.CreateDirectory(path);
			}
			catch
			{
				// The localized text gets the folder path in place of "%1".
				throw new System.Exception(GetLabel("ERR_COULD_NOT_CREATE").Replace("%1",path));
			}
			// Each named entry is written fresh, deleting any existing file first. The byte slot
			// is nulled after writing so the buffer is no longer held by the list.
			for(int i=0;i<l.Length;i+=2)
				if(l[i] != null)
				{
					string fullPath = GetFilePath(path, l[i].ToString());
					if(File.Exists(fullPath)) 
						File.Delete(fullPath);
					FileStream fs = File.Create(fullPath);
					try
					{
						fs.Write((byte[]) l[i+1],0,((byte[]) l[i+1]).Length);
						l[i+1] = null;
					}
					catch (System.Exception e)
					{
						throw e;
					}
					finally
					{
						fs.Close();
					}
				}
			// versionInfo[3] becomes the content of version.dat, which
			// NewsControl.GetVersionExists compares on the next start.
			if(full)
				this.WriteTimeStamp(path, versionInfo[3]);
		}

		/// <summary>
		/// Asks for the file count and the total size, then fetches each file by index as a
		/// name/bytes pair. For a count of 3 the result has 6 slots. Cumulative bytes go to
		/// ReceivedCallback after each non-empty file.
		/// </summary>
		private object[] GetFilesSyncronically(object component)
		{
			try
			{
				int count = 0;
				bool full = component == null;
				if (!full)
					throw new System.Exception("Synchronous download of partial components is not supported");
				if (full)
					count = (int) Ixnetra.Remoter.Rules.Call("Deployment.GetClientFileCount");
				int total = (int) Ixnetra.Remoter.Rules.Call("Deployment.GetClientSize");
				_basicDisplay = true;
				object[] result = new object[count*2];
				int read = 0;
				for (int i=0; i<count; i++)
				{
					object[] f = (object[]) Ixnetra.Remoter.Rules.Call("Deployment.GetClientFile",i);					
					result[i*2]=f[0];
					result[i*2+1]=f[1];
					if ((result[i*2]!=null) && (result[i*2+1]!=null))
					{
						read += ((byte[])result[i*2+1]).Length;
						this.ReceivedCallback(read, total);
					}
				}
				_basicDisplay = false;
				return result;
			}
			catch (System.Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Joins the folder and the name, then rejects any name that resolves outside the folder.
		/// For example "..\x.dll" resolves above it and throws. The root ends with a separator, so
		/// a sibling folder such as "C:\a\bc" does not pass as inside "C:\a\b".
		/// </summary>
		private static string GetFilePath(string folder, string fileName)
		{
			string fullPath = folder + @"\" + fileName;
			string root = Path.GetFullPath(folder + @"\");
			if (!Path.GetFullPath(fullPath).StartsWith(root, System.StringComparison.OrdinalIgnoreCase))
				throw new System.Exception("Invalid file name: " + fileName);
			return fullPath;
		}

		private void WriteTimeStamp(string path, string version)
		{
			// Overwrites any existing version.dat in the folder.
			string fullPath = path + @"\version.dat";
			System.IO.StreamWriter sw = new System.IO.StreamWriter(fullPath);
			sw.Write(version);
			sw.Close();
		}

		/// <summary>
		/// The bar only moves forward. For example, 512000 of 1024000 bytes gives 50 percent. The
		/// label keeps its text up to "..." and appends "(500/1000kb)". A value of -1 for either
		/// count skips the text update. The method always returns true.
		/// </summary>
		internal bool ReceivedCallback(int received, int total)
		{
			int percent = (100 * received) / total;
			if (percent > progress.progressBar1.Value) 
			{
				progress.progressBar1.Value = percent;
				progress.progressBar1.Refresh();
			}
			if ((received != -1) && (total != -1) && (!_basicDisplay))
			{
				// Relies on the label containing "...", which Get sets before any callback.
				string txtPresentacion = progress.lblText.Text.Substring(0,progress.lblText.Text.IndexOf("..."));				
				progress.lblText.Text = txtPresentacion + "... (" + (received/1024).ToString() + "/" + (total/1024).ToString() + "kb)";
				progress.lblText.Refresh();
			}
			return true;
		}
	}

}
