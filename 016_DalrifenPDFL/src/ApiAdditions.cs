/*
 * Wraps two natively held objects, QRColor with Red, Green and Blue values and QREncodeParams with
 * text, placement, size, error level, quiet zone and two colors, so managed code can read and
 * write their fields through PDFLPINVOKE. Each wrapper keeps a native handle plus an ownership
 * flag, and frees the native object only while it owns it. Public constructors create the native
 * object, fetch a wrapper from SWIGObjectFactory, and take over that wrapper's handle and
 * ownership. After every native call, a pending exception flag is checked, so native errors
 * surface as managed exceptions right after the call that raised them.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL
{
#region PDFL 10.x Additions
    public partial class QRColor: IDisposable
    {
        /// <summary>
        /// HandleRef ties the native pointer to this wrapper, so the wrapper stays alive for the
        /// length of each interop call it is passed to.
        /// </summary>
        private HandleRef swigCPtr;
        /// <summary>
        /// True while this wrapper is responsible for deleting the native object; Dispose and the
        /// handle-taking constructor both clear it.
        /// </summary>
        protected bool swigCMemOwn;

        internal QRColor(IntPtr cPtr, bool cMemoryOwn)
        {
            swigCMemOwn = cMemoryOwn;
            swigCPtr = new HandleRef(this, cPtr);
        }

        /// <summary>
        /// Lets a null QRColor be passed to native calls as a zero handle instead of throwing, as
        /// the QREncodeParams constructor and color setters rely on.
        /// </summary>
        internal static HandleRef getCPtr(QRColor obj)
        {
            return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
        }

        /// <summary>
        /// The finalizer passes false, so only the native delete runs and DisposeChildren, which
        /// can throw, is not called on the finalizer thread.
        /// </summary>
        ~QRColor()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Safe to call more than once: the first call zeroes the handle, so a second call finds
        /// IntPtr.Zero and does nothing.
        /// </summary>
        public virtual void Dispose(bool disposing)
        {
            lock (this)
            {
                if (swigCPtr.Handle != IntPtr.Zero)
                {
                    // A non-owning wrapper, for example one whose ownership moved to another
                    // wrapper, only forgets its handle and never deletes.
                    if (swigCMemOwn)
                    {
                        if (disposing)
                        {
                            DisposeChildren();
                        }
                        // The flag is cleared before the delete, so even if the delete throws, a
                        // later call cannot delete the same native object again.
                        swigCMemOwn = false;
                        PDFLPINVOKE.delete_QRColor(swigCPtr);
                    }
                    swigCPtr = new HandleRef(null, IntPtr.Zero);
                }
            }
        }

        /// <summary>
        /// The pointer from the native constructor is discarded; the result is whatever object
        /// SWIGObjectFactory.Retrieve returns, cast to QRColor.
        /// </summary>
        internal static QRColor ConstructorRetrieve(IntPtr ignored)
        {
            return (QRColor) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
        }

        /// <summary>
        /// Exists only to select the handle-taking constructor overload; new InternalConstruct()
        /// yields its default value, Signifier.
        /// </summary>
        internal enum InternalConstruct {
          Signifier
        }

        /// <summary>
        /// Takes over rhs's handle and ownership. If rhs owned the native object, afterwards this
        /// owns it and rhs does not, so disposing rhs only resets its handle and disposing this
        /// deletes once. A null rhs leaves an empty, non-owning wrapper.
        /// </summary>
        internal QRColor(QRColor rhs, QRColor.InternalConstruct signifier) {
          if (rhs == null) {
                  swigCPtr = new HandleRef(null, IntPtr.Zero);
                  swigCMemOwn = false;
          } else {
                  swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
                  swigCMemOwn = rhs.swigCMemOwn;
                  rhs.swigCMemOwn = false;
          }
        }

        /// <summary>
        /// Creation runs in order: new_QRColor, factory retrieval, then the ownership transfer
        /// above; the pending check only runs after all three.
        /// </summary>
        public QRColor() : this(ConstructorRetrieve(PDFLPINVOKE.new_QRColor()), new QRColor.InternalConstruct()) {
            if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        }
    
        private void DisposeChildren() {
            PDFLPINVOKE.QRColor_DisposeChildren(swigCPtr);
            if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        }

        /// <summary>
        /// Each getter reads the native value before checking for a pending exception, so if a
        /// native error occurred the value read is dropped and the exception is thrown instead.
        /// </summary>
        public int Red {
            set {
                PDFLPINVOKE.QRColor_Red_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                int ret = PDFLPINVOKE.QRColor_Red_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public int Green {
            set {
                PDFLPINVOKE.QRColor_Green_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                int ret = PDFLPINVOKE.QRColor_Green_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public int Blue {
            set {
                PDFLPINVOKE.QRColor_Blue_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                int ret = PDFLPINVOKE.QRColor_Blue_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }
    }


    public partial class QREncodeParams: IDisposable
    {
        private HandleRef swigCPtr;
        protected bool swigCMemOwn;

        /// <summary>
        /// Same ownership model as QRColor: the handle plus a flag that decides whether Dispose
        /// deletes the native object.
        /// </summary>
        internal QREncodeParams(IntPtr cPtr, bool cMemoryOwn)
        {
            swigCMemOwn = cMemoryOwn;
            swigCPtr = new HandleRef(this, cPtr);
        }

        internal static HandleRef getCPtr(QREncodeParams obj)
        {
            return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
        }

        ~QREncodeParams()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Same rules as QRColor.Dispose: repeat calls do nothing, and only an owning wrapper calls
        /// delete_QREncodeParams, with DisposeChildren only on explicit disposal.
        /// </summary>
        public virtual void Dispose(bool disposing)
        {
            lock (this)
            {
                if (swigCPtr.Handle != IntPtr.Zero)
                {
                    if (swigCMemOwn)
                    {
                        if (disposing)
                        {
                            DisposeChildren();
                        }
                        swigCMemOwn = false;
                        PDFLPINVOKE.delete_QREncodeParams(swigCPtr);
                    }
                    swigCPtr = new HandleRef(null, IntPtr.Zero);
                }
            }
        }

        internal static QREncodeParams ConstructorRetrieve(IntPtr ignored)
        {
            return (QREncodeParams) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
        }

        internal enum InternalConstruct {
          Signifier
        }

        internal QREncodeParams(QREncodeParams rhs, QREncodeParams.InternalConstruct signifier) {
          if (rhs == null) {
                  swigCPtr = new HandleRef(null, IntPtr.Zero);
                  swigCMemOwn = false;
          } else {
                  swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
                  swigCMemOwn = rhs.swigCMemOwn;
                  rhs.swigCMemOwn = false;
          }
        }

        /// <summary>
        /// The enum is passed as an int, and null colors go through QRColor.getCPtr as zero
        /// handles. None of the numbers or the text are checked here; any validation happens
        /// natively and is reported through the pending exception check.
        /// </summary>
        public QREncodeParams(string text, double x, double y, double width, double height, QRErrorCorrectionLevel errorLevel, uint quietZoneSize, QRColor codeColor, QRColor backgroundColor) : this(ConstructorRetrieve(PDFLPINVOKE.new_QREncodeParams(text, x, y, width, height, (int)errorLevel, quietZoneSize, QRColor.getCPtr(codeColor), QRColor.getCPtr(backgroundColor))), new QREncodeParams.InternalConstruct()) {
            if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        }
    
        private void DisposeChildren() {
            PDFLPINVOKE.QREncodeParams_DisposeChildren(swigCPtr);
            if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        }

        /// <summary>
        /// Strings cross the interop boundary in both directions; the getter returns whatever
        /// string the native side gives back.
        /// </summary>
        public string TextToEncode {
            set {
                PDFLPINVOKE.QREncodeParams_TextToEncode_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                string ret = PDFLPINVOKE.QREncodeParams_TextToEncode_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public double X {
            set {
                PDFLPINVOKE.QREncodeParams_X_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                double ret = PDFLPINVOKE.QREncodeParams_X_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public double Y {
            set {
                PDFLPINVOKE.QREncodeParams_Y_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                double ret = PDFLPINVOKE.QREncodeParams_Y_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public double Width {
            set {
                PDFLPINVOKE.QREncodeParams_Width_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                double ret = PDFLPINVOKE.QREncodeParams_Width_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public double Height {
            set {
                PDFLPINVOKE.QREncodeParams_Height_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                double ret = PDFLPINVOKE.QREncodeParams_Height_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        /// <summary>
        /// Declared uint, so negative sizes cannot be passed from managed code.
        /// </summary>
        public uint QuietZoneSize {
            set {
                PDFLPINVOKE.QREncodeParams_QuietZoneSize_set(swigCPtr, value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                uint ret = PDFLPINVOKE.QREncodeParams_QuietZoneSize_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        /// <summary>
        /// Casting an int to an enum does not validate it, so the getter can return a number that
        /// matches no declared QRErrorCorrectionLevel member.
        /// </summary>
        public QRErrorCorrectionLevel ErrorCorrectionLevel {
            set {
                PDFLPINVOKE.QREncodeParams_ErrorCorrectionLevel_set(swigCPtr, (int)value);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                QRErrorCorrectionLevel ret = (QRErrorCorrectionLevel)PDFLPINVOKE.QREncodeParams_ErrorCorrectionLevel_get(swigCPtr);
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public QRColor CodeColor {
            set {
                PDFLPINVOKE.QREncodeParams_CodeColor_set(swigCPtr, QRColor.getCPtr(value));
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                // The native getter's return value is not used; the QRColor handed back is the one
                // SWIGObjectFactory.Retrieve returns next.
                PDFLPINVOKE.QREncodeParams_CodeColor_get(swigCPtr);
                QRColor ret = (QRColor) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }

        public QRColor BackgroundColor {
            set {
                // Only the color's native handle is passed; a null value is sent as a zero handle.
                PDFLPINVOKE.QREncodeParams_BackgroundColor_set(swigCPtr, QRColor.getCPtr(value));
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
            } get {
                PDFLPINVOKE.QREncodeParams_BackgroundColor_get(swigCPtr);
                QRColor ret = (QRColor) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
                if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
                return ret;
            }
        }
    }
#endregion
}
