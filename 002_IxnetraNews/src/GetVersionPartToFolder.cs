/*
 * Downloads client files through Rules.Call and writes them into a local folder, either replacing
 * the whole client or installing one component over it. Get shows a frmProgress window and fetches
 * a flat array of alternating file names and byte contents. For a full download it then deletes
 * and recreates the folder, writes each file and adds a version.dat stamp. Progress reaches
 * ReceivedCallback from the remoting notification or from GetFilesSyncronically's per-file loop,
 * which sets _basicDisplay so only the bar moves.
 */
using System;
using System.Windows.Forms;
using System.Security.Cryptography;
using System.IO;
using Ixnetra.News.Client;
using Ixnetra.News.Resources;
using Ixnetra.News.Serializing;
using Ixnetra.Remoter;

namespace Ixnetra.News
{
	/// <summary>
	/// Summary description for GetVersionPartToFolder.
	/// </summary>
	public class GetVersionPartToFolder
	{
		private Ixnetra.News.Client.frmProgress progress=null;

		public GetVersionPartToFolder()
		{
		}

        string GetLabel(string label)
        {
            return Tx.Get(label);
        }

		public void Get(string path, string[] versionInfo, object modComponent)
		{
			// A null component means the full client, so the folder is wiped, recreated and
			// stamped; otherwise existing files stay and only the returned ones are overwritten.
			bool cleanAll=modComponent==null;

			bool finded=Directory.Exists(path);
			
			string message;
			if (cleanAll)
			{
				if (finded)
					message=GetLabel("LBL_UPDATING")+"...";
				else
					message=GetLabel("LBL_DOWNLOADING")+"...";
			}
			else
			{
				message=GetLabel("LBL_COMPONENT_INSTALL")+"...";
			}

			progress = new frmProgress();
			progress.lblText.Text =message;
			progress.lblText.SelectionLength=0;
			progress.lblText.Refresh();

			progress.progressBar1.Value=5;
			progress.Show();
			progress.progressBar1.Focus();
			progress.Refresh();
			progress.lblText.Text = " "+message;
			progress.lblText.Refresh();
			Application.DoEvents();			

			bool syncronically=System.Environment.OSVersion.Platform == PlatformID.Win32NT;

			object []data;

			try
			{
				// Win32NT systems and component installs make one bulk call, with
				// ActiveNotification routing byte counts to ReceivedCallback; full downloads on
				// other platforms fetch file by file.
				if ( syncronically == true ||  cleanAll==false)
				{
					Ixnetra.Remoter.ActiveNotification.Set(new BytesReceived(ReceivedCallback));
					if (cleanAll)
						data=(object [])Rules.Call("Deployment.GetClient");
					else
						data=(object [])Rules.Call("Deployment.GetClientComponent", modComponent);
				}
				else
				{
					data=this.GetFilesSyncronically(modComponent);
				}
			}
			catch (Exception e)
			{
				throw e;
			}
			finally
			{
				// This runs on both success and failure, so the notification hook never outlives
				// this call and the window is always hidden.
				Ixnetra.Remoter.ActiveNotification.Clear();
				progress.Hide();
			}		
			
			//borramos carpeta
			if (finded)
			{
				try 
				{
					if (cleanAll)
					{
						Directory.Delete(path,true); 
					}
				} 
				catch
				{
					throw new Exception(GetLabel("ERR_COULD_NOT_DELETE"));
				}
			}

			//creamos carpeta
			try
			{
				if (cleanAll)
				{
					Directory.CreateDirectory(path);
				}
			}
			catch
			{
				throw new Exception(GetLabel("ERR_COULD_NOT_CREATE").Replace("%1", path));
			}

			//guardamos los ficheros
			for (int i=0;i<data.Length;i=i+2)
			{
				if (data[i] !=null)
				{
					
					string fullFileName=GetFileNameInFolder(path, data[i].ToString());

					if(File.Exists(fullFileName))
					{
						File.Delete(fullFileName);
					}
					FileStream stream=File.Create(fullFileName);
					try
					{
						stream.Write((byte []) data[i+1], 0 , ((byte[])data[i+1]).Length);
						data[i+1]=null;
					}
					catch (Exception e)
					{
						throw e;
					}
					finally
					{
						stream.Close();
					}
				}
			}

			//Guardar fichero de version para control de ultima actualizacion
			if (cleanAll)
			{
				WriteTimeStamp(path,versionInfo[3]);
			}

		}

		bool _basicDisplay=false;
		object [] GetFilesSyncronically(object component)
		{
			try
			{
				//preparamos listado
				int length=0;
				bool cleanAll=component==null;

				if (cleanAll==false)
					throw new Exception("Synchronous download of partial components is not supported");

                if (component == null)
                    length = (int)Rules.Call("Deployment.GetClientFileCount");

				int total=(int)Rules.Call("Deployment.GetClientSize");

				_basicDisplay=true;

				object [] objects=new object [length *2 ];

				int bytesReceived=0;
				for (int i=0;i<length ;i++)
				{
					object [] file= (object [])Rules.Call("Deployment.GetClientFile", i);
					objects[i*2]=file[0];
					objects[i*2+1]=file[1];
					if (objects[i*2]!=null && objects[i*2+1]!=null)
					{
						bytesReceived+=((byte[])objects[i*2+1]).Length;
						this.ReceivedCallback(bytesReceived, total);
					}
				}
				_basicDisplay=false;
				return objects;

			}
			catch (Exception e)
			{
				throw e;
			}
		}


		private static string GetFileNameInFolder(string path, string fileName)
		{
			// The base folder ends in exactly one separator. For path C:\app and name ..\x.dll,
			// the result C:\x.dll does not start with C:\app\ and is rejected.
			string baseFolder=Path.GetFullPath(path+"\\").TrimEnd('\\', '/')+Path.DirectorySeparatorChar;
			string fullFileName=Path.GetFullPath(path+"\\"+fileName);
			if (!fullFileName.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase))
				throw new Exception("Invalid file name: "+fileName);
			return fullFileName;
		}

		private void WriteTimeStamp(string path, string version)
		{
			string fileName=path+@"\version.dat";
			StreamWriter sw=new StreamWriter(fileName);
			sw.Write(version);
			sw.Close();
		}

		
		internal bool ReceivedCallback(int received, int total)
		{			
			// This gives percent done, so 512000 of 1024000 bytes gives 50; a lower value never
			// moves the bar back.
			int limit=(100*received)/total;
			
			if (limit>progress.progressBar1.Value)
			{
				progress.progressBar1.Value=limit;
				progress.progressBar1.Refresh();
			}
			if (received != -1 && total != -1 && _basicDisplay==false)
			{
				// The code keeps the text up to the first "..." and appends kilobytes, giving
				// "<label>... (500/1000kb)"; Get always ends the label with "...".
				progress.lblText.Text = progress.lblText.Text.Substring(0, progress.lblText.Text.IndexOf("...")) + "... (" + (received / 1024) + "/" + (total / 1024) + "kb)";
				progress.lblText.Refresh();
			}
			return true;
		}
	}
}
