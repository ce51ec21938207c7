/*
 * Declares the entry points of a native PDF engine library and a thin managed layer over them.
 * wPDFControlDLL binds each export by P/Invoke, and CustomwPDFWrap states the same calls as
 * abstract members. wPDFControlWrap forwards every call unchanged to wPDFControlDLL, so code
 * holding a CustomwPDFWrap can use either this library or the RTF-to-PDF one through wRTF2PDFWrap.
 * wPDFDefines holds numeric ids whose names match the callback, integer and string property
 * setters and engine messages. wWindowsWrap exposes the shell's ShellExecute.
 */
using System;
using System.Runtime.InteropServices;
namespace wPDF {
internal class wWindowsWrap
{
    /// <summary>
    /// CharSet.Auto selects the Unicode ShellExecute entry point on current Windows; the returned
    /// IntPtr is a status value, where values above 32 mean success.
    /// </summary>
    [DllImport("shell32.dll", CharSet = CharSet.Auto)]
    public static extern IntPtr ShellExecute(
        IntPtr HWND,
        string Operation,
        string FileName,
        string Parameters,
        string Directory,
        int    ShowCmd);
};



/// <summary>
/// Enum values are fixed ids and not consecutive (eIntProps skips 7, 9 and 14 to 19, and
/// eMessageIDs jumps from 4 to 24), so members must keep their numbers.
/// </summary>
internal class wPDFDefines {
internal enum eCallbackProps {
    OnStreamOpen = 1,
    OnStreamWrite = 2,
    OnStreamClose = 3,
    OnError = 4,
    OnMessage = 5,
    OnGetText = 6 };

internal enum eIntProps {
    Encoding = 1,
    TextCompression = 2,
    PageMode = 3,
    FontMode = 4,
    Encryption = 5,
    InputFileMode = 6,
    JPEGCompress = 8,
    DevModes = 10,
    PDFOptions = 11,
    Thumbnails = 12,
    Security = 13,
    UseForAllSubsequent = 20 };
internal enum eStringProps {
    Author = 1,
    Date = 2,
    ModDate = 3,
    Producer = 4,
    Title = 5,
    Subject = 6,
    Keywords = 7,
    Creator = 8,
    IncludedFonts = 9,
    ExcludedFonts = 10,
    OwnerPassword = 11,
    UserPassword = 12,
    InputFile = 13,
    MergeFieldStart = 14,
    MergeFieldContents = 15
    };

internal enum eMessageIDs {
    BeforeBeginDoc  = 1,
    AfterEndDoc     = 2,
    EmbedFont       = 3, 
    InputPDFFile    = 4
    ,AfterBeginDoc    = 24,
    BeforeEndDoc    = 25,
    AfterStartPage  = 26,
    BeforeEndPage   = 27
};



}	
    /// <summary>
    /// Imports bind lazily: a missing DLL surfaces as DllNotFoundException and a missing export as
    /// EntryPointNotFoundException at the first call, not when the class loads.
    /// </summary>
    internal class wPDFControlDLL
    {
	/// <summary>
	/// Each DllImport refers to this constant, and the name is resolved by the normal Windows DLL
	/// search.
	/// </summary>
	private const string DLLNAME = "wPDFControl02.DLL";
/// <summary>
/// String parameters without an explicit CharSet are marshaled as ANSI, the DllImport default.
/// </summary>
[DllImport(DLLNAME)]
public static extern int SetLicenseKey(uint Number,string Name,string Code);
[DllImport(DLLNAME)]
public static extern int InitializeEngine(
                                                   );
[DllImport(DLLNAME)]  
public static extern void FinalizeEngine(int env);
/// <summary>
/// The bool return is marshaled from a 4-byte Win32 BOOL by default.
/// </summary>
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
/// <summary>
/// Native code receives only a pointer to the array's data, which is why its length travels
/// separately in buflen.
/// </summary>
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
/// Passes a managed delegate as a native function pointer; if the native side keeps it past the
/// call, the caller must keep the delegate referenced or the garbage collector may reclaim it.
/// </summary>
[DllImport(DLLNAME)]
public static extern void SetCallback(int env,int id,CallBack PDFCallback);
/// <summary>
/// TextLen travels beside Text because the native side receives only a pointer to the string.
/// </summary>
[DllImport(DLLNAME)]
public static extern int ExecCommand(int env,int id,int Value,string Text,int TextLen);
/// <summary>
/// Buffer is raw memory the caller allocates and frees; only the pointer and its length cross the
/// boundary.
/// </summary>
[DllImport(DLLNAME)]
public static extern int ExecXCommand(int env,int id,int Value,IntPtr Buffer,int BufferLen);

}
    /// <summary>
    /// Shared call set for both native engines, so callers choose an implementation once and make
    /// the same calls on either one.
    /// </summary>
    internal abstract class CustomwPDFWrap {
        public abstract int SetLicenseKey(uint Number,string Name,string Code);
        public abstract int InitializeEngine();
        public abstract void FinalizeEngine(int env);
        public abstract bool BeginDoc(int env,string fileName,bool UseStream);
        public abstract void EndDoc(int env);
        public abstract void StartPage(int env,int Width,int Height,int Rotation);
        public abstract void EndPage(int env);
        public abstract void StartWatermark(int env,string Name,int Width,int Height);
        public abstract void EndWatermark(int env);  
        public abstract void DrawWatermark(int env,string Name,int Rotation);

        public abstract IntPtr GetDC(int env);
        public abstract void DrawMetafile(int env,IntPtr meta, int x,int y,int w,int h,int xres,int yres );
        public abstract int DrawBMP(int env,int x,int y,int w,int h,IntPtr BitmapHandle);
        public abstract int DrawJPEG(int env,int x,int y,int w,int h,int jpeg_w,int jpeg_h,byte [] buffer,int buflen);
        public abstract int DrawBitmapFile(int env,int x,int y,int w,int h,string FileName);
        public abstract int DrawBitmapClone(int env,int x,int y,int w,int h,int BitmapID);
        public abstract void SetSProp(int env,int id,string Value);
        public abstract void SetIProp(int env,int id,int Value);

        public abstract void SetCallback(int env,int id,CallBack PDFCallback);
        public abstract int ExecCommand(int env,int id,int Value,string Text,int TextLen);
        public abstract int ExecXCommand(int env,int id,int Value,IntPtr Buffer,int BufferLen);
    }

    /// <summary>
    /// Each override calls the wPDFControlDLL import of the same name with unchanged arguments and
    /// returns its result, adding no checks.
    /// </summary>
    internal class wPDFControlWrap:CustomwPDFWrap {
        public override int SetLicenseKey(uint Number,string Name,string Code) {
            int result=wPDFControlDLL.SetLicenseKey(Number,Name,Code);
            return result;
        }

        public override int InitializeEngine() {
            int result=wPDFControlDLL.InitializeEngine();
            return result;
        }

        public override void FinalizeEngine(int env) {
            wPDFControlDLL.FinalizeEngine(env);
        }

        public override bool BeginDoc(int env,string fileName,bool UseStream) {
            bool result=wPDFControlDLL.BeginDoc(env,fileName,UseStream);
            return result;
        }

        public override void EndDoc(int env) {
            wPDFControlDLL.EndDoc(env);
        }

        public override void StartPage(int env,int Width,int Height,int Rotation) {
            wPDFControlDLL.StartPage(env,Width,Height,Rotation);
        }

        public override void EndPage(int env) {
            wPDFControlDLL.EndPage(env);
        }

        public override void StartWatermark(int env,string Name,int Width,int Height) {
            wPDFControlDLL.StartWatermark(env,Name,Width,Height);
        }

        public override void EndWatermark(int env) {
            wPDFControlDLL.EndWatermark(env);
        }

        public override void DrawWatermark(int env,string Name,int Rotation) {
            wPDFControlDLL.DrawWatermark(env,Name,Rotation);
        }

        public override IntPtr GetDC(int env)
        {
            IntPtr result=wPDFControlDLL.GetDC(env);
            return result;
        }
        public override void DrawMetafile(int env,IntPtr meta, int x,int y,int w,int h,int xres,int yres ) {
            wPDFControlDLL.DrawMetafile(env,meta,x,y,w,h,xres,yres);
        }

        public override int DrawBMP(int env,int x,int y,int w,int h,IntPtr BitmapHandle) {
            int result=wPDFControlDLL.DrawBMP(env,x,y,w,h,BitmapHandle);
            return result;
        }

        public override int DrawJPEG(int env,int x,int y,int w,int h,int jpeg_w,int jpeg_h,byte [] buffer,int buflen) {
            int result=wPDFControlDLL.DrawJPEG(env,x,y,w,h,jpeg_w,jpeg_h,buffer,buflen);
            return result;
        }

        public override int DrawBitmapFile(int env,int x,int y,int w,int h,string FileName) {
            int result=wPDFControlDLL.DrawBitmapFile(env,x,y,w,h,FileName);
            return result;
        }

        public override int DrawBitmapClone(int env,int x,int y,int w,int h,int BitmapID)
        {
            int result=wPDFControlDLL.DrawBitmapClone(env,x,y,w,h,BitmapID);
            return result;
        }

        public override void SetSProp(int env,int id,string Value) {
            wPDFControlDLL.SetSProp(env,id,Value);
        }

        public override void SetIProp(int env,int id,int Value) {
            wPDFControlDLL.SetIProp(env,id,Value);
        }

        public override void SetCallback(int env,int id,CallBack PDFCallback) {
            wPDFControlDLL.SetCallback(env,id,PDFCallback);
        }

        public override int ExecCommand(int env,int id,int Value,string Text,int TextLen) {
            int result=wPDFControlDLL.ExecCommand(env,id,Value,Text,TextLen);
            return result;
        }

        public override int ExecXCommand(int env,int id,int Value,IntPtr Buffer,int BufferLen) {
            int result=wPDFControlDLL.ExecXCommand(env,id,Value,Buffer,BufferLen);
            return result;
        }




    }
}
