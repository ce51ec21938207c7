/*
 * Implements CustomwPDFWrap by forwarding every member to wRTF2PDFDLL with unchanged arguments and
 * returning its result, mirroring wPDFControlWrap for the other library. Code that holds a
 * CustomwPDFWrap can switch engines by choosing which wrapper it creates, with no other change to
 * its calls. No member adds checks, caching or state, so errors and return codes come straight
 * from the native library.
 */
using System;
namespace wPDF {
    /// <summary>
    /// The class has no fields, so instances are interchangeable and each call depends only on its
    /// arguments.
    /// </summary>
    internal class wRTF2PDFWrap:CustomwPDFWrap {
        public override int SetLicenseKey(uint Number,string Name,string Code) {
            int result=wRTF2PDFDLL.SetLicenseKey(Number,Name,Code);
            return result;
        }

        /// <summary>
        /// The returned int is passed through as is, with no managed check of its value.
        /// </summary>
        public override int InitializeEngine() {
            int result=wRTF2PDFDLL.InitializeEngine();
            return result;
        }

        public override void FinalizeEngine(int env) {
            wRTF2PDFDLL.FinalizeEngine(env);
        }

        /// <summary>
        /// The native BOOL comes back through the import's default bool marshaling.
        /// </summary>
        public override bool BeginDoc(int env,string fileName,bool UseStream) {
            bool result=wRTF2PDFDLL.BeginDoc(env,fileName,UseStream);
            return result;
        }

        public override void EndDoc(int env) {
            wRTF2PDFDLL.EndDoc(env);
        }

        public override void StartPage(int env,int Width,int Height,int Rotation) {
            wRTF2PDFDLL.StartPage(env,Width,Height,Rotation);
        }

        public override void EndPage(int env) {
            wRTF2PDFDLL.EndPage(env);
        }

        public override void StartWatermark(int env,string Name,int Width,int Height) {
            wRTF2PDFDLL.StartWatermark(env,Name,Width,Height);
        }

        public override void EndWatermark(int env) {
            wRTF2PDFDLL.EndWatermark(env);
        }

        public override void DrawWatermark(int env,string Name,int Rotation) {
            wRTF2PDFDLL.DrawWatermark(env,Name,Rotation);
        }

        /// <summary>
        /// The handle is forwarded exactly as returned; this class does not release it.
        /// </summary>
        public override IntPtr GetDC(int env)
        {
            IntPtr result=wRTF2PDFDLL.GetDC(env);
            return result;
        }
        public override void DrawMetafile(int env,IntPtr meta, int x,int y,int w,int h,int xres,int yres ) {
            wRTF2PDFDLL.DrawMetafile(env,meta,x,y,w,h,xres,yres);
        }

        public override int DrawBMP(int env,int x,int y,int w,int h,IntPtr BitmapHandle) {
            int result=wRTF2PDFDLL.DrawBMP(env,x,y,w,h,BitmapHandle);
            return result;
        }

        public override int DrawJPEG(int env,int x,int y,int w,int h,int jpeg_w,int jpeg_h,byte [] buffer,int buflen) {
            int result=wRTF2PDFDLL.DrawJPEG(env,x,y,w,h,jpeg_w,jpeg_h,buffer,buflen);
            return result;
        }

        public override int DrawBitmapFile(int env,int x,int y,int w,int h,string FileName) {
            int result=wRTF2PDFDLL.DrawBitmapFile(env,x,y,w,h,FileName);
            return result;
        }

        public override int DrawBitmapClone(int env,int x,int y,int w,int h,int BitmapID)
        {
            int result=wRTF2PDFDLL.DrawBitmapClone(env,x,y,w,h,BitmapID);
            return result;
        }

        public override void SetSProp(int env,int id,string Value) {
            wRTF2PDFDLL.SetSProp(env,id,Value);
        }

        public override void SetIProp(int env,int id,int Value) {
            wRTF2PDFDLL.SetIProp(env,id,Value);
        }

        /// <summary>
        /// The delegate goes straight to native code and the wrapper keeps no reference to it, so
        /// keeping it alive is the caller's job.
        /// </summary>
        public override void SetCallback(int env,int id,CallBack PDFCallback) {
            wRTF2PDFDLL.SetCallback(env,id,PDFCallback);
        }

        public override int ExecCommand(int env,int id,int Value,string Text,int TextLen) {
            int result=wRTF2PDFDLL.ExecCommand(env,id,Value,Text,TextLen);
            return result;
        }

        /// <summary>
        /// Buffer and BufferLen are forwarded as given; the wrapper neither allocates nor frees
        /// that memory.
        /// </summary>
        public override int ExecXCommand(int env,int id,int Value,IntPtr Buffer,int BufferLen) {
            int result=wRTF2PDFDLL.ExecXCommand(env,id,Value,Buffer,BufferLen);
            return result;
        }




    }

}
