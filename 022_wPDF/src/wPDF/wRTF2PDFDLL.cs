/*
 * P/Invoke declarations for a second native engine, with the same entry points and signatures as
 * wPDFControlDLL; only the library name differs. This lets wRTF2PDFWrap implement CustomwPDFWrap
 * the same way wPDFControlWrap does.
 */
using System;
using System.Runtime.InteropServices;
namespace wPDF {
    internal class wRTF2PDFDLL
    {
	    /// <summary>
	    /// Every DllImport below refers to this constant, so changing it retargets all imports at
	    /// once.
	    /// </summary>
	    private const string DLLNAME = "wRTF2PDF02.DLL";
[DllImport(DLLNAME)]
public static extern int SetLicenseKey(uint Number,string Name,string Code);
[DllImport(DLLNAME)]
public static extern int InitializeEngine(
                                                   );
[DllImport(DLLNAME)]  
public static extern void FinalizeEngine(int env);
[DllImport(DLLNAME)]
public static extern bool  BeginDoc(int env,string fileName,bool UseStream);
[DllImport(DLLNAME)]
public static extern void  EndDoc(int env);
[DllImport(DLLNAME)]
public static extern void  StartPage(int env,int Width,int Height,int Rotation);
[DllImport(DLLNAME)]
public static extern void  EndPage(int env);
[DllImport(DLLNAME)]
public static extern void StartWatermark(int env,string Name,int Width,int Height);
[DllImport(DLLNAME)]
public static extern void EndWatermark(int env);  
[DllImport(DLLNAME)]
public static extern void DrawWatermark(int env,string Name,int Rotation);

[DllImport(DLLNAME)]
public static extern IntPtr GetDC(int env);
[DllImport(DLLNAME)]
public static extern void DrawMetafile(int env,IntPtr meta, int x,int y,int w,int h,int xres,int yres );
[DllImport(DLLNAME)]
public static extern int DrawBMP(int env,int x,int y,int w,int h,IntPtr BitmapHandle);
[DllImport(DLLNAME,CharSet=CharSet.Ansi)]
public static extern int DrawJPEG(int env,int x,int y,int w,int h,int jpeg_w,int jpeg_h,byte [] buffer,int buflen);
[DllImport(DLLNAME)]
public static extern int DrawBitmapFile(int env,int x,int y,int w,int h,string FileName);
[DllImport(DLLNAME)]
public static extern int DrawBitmapClone(int env,int x,int y,int w,int h,int BitmapID);

[DllImport(DLLNAME)]
public static extern void SetSProp(int env,int id,string Value);
[DllImport(DLLNAME)]
public static extern void SetIProp(int env,int id,int Value);
/// <summary>
/// As with the other library, if native code keeps this callback, the delegate must stay referenced
/// on the managed side for as long as it may be called.
/// </summary>
[DllImport(DLLNAME)]
public static extern void SetCallback(int env,int id,CallBack PDFCallback);
[DllImport(DLLNAME)]
public static extern int ExecCommand(int env,int id,int Value,string Text,int TextLen);
[DllImport(DLLNAME)]
public static extern int ExecXCommand(int env,int id,int Value,IntPtr Buffer,int BufferLen);

}
}
