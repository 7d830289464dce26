/*
 * Wraps a native vector of 64-bit integers, reached through a pointer, as a .NET list of long:
 * each member forwards to a matching PDFLPINVOKE entry point. The swigCMemOwn flag decides whether
 * Dispose or the finalizer deletes the native object. Calls that can fail natively check
 * SWIGPendingException.Pending right afterwards and rethrow what it holds. The nested enumerator
 * reads elements through the indexer and ends early once the native count changes.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;
using SkiaSharp;

namespace Dalrifen.PDFL {

	internal class Int64Vector : IDisposable, IEnumerable<long>
		, global::System.Collections.IEnumerable
 {
	  /// <summary>
	  /// Native vector pointer; the HandleRef keeps this wrapper reachable for the duration of each
	  /// native call.
	  /// </summary>
	  private HandleRef swigCPtr;
	  /// <summary>
	  /// True when this wrapper must delete the native vector itself; false for a vector it only
	  /// borrows.
	  /// </summary>
	  protected bool swigCMemOwn;
		public bool IsFixedSize {
			get {
				return false;
			}
		}
		public bool IsReadOnly {
			get {
				return false;
			}
		}

		/// <summary>
		/// Both accessors go through getitem and setitem, so a failure on the native side arrives
		/// as the rethrown pending exception.
		/// </summary>
		public long this[int index]  {
			get {
				return getitem(index);
			}
			set {
				setitem(index, value);
			}
		}

		public int Capacity {
			get {
				return (int)capacity();
			}
		}

	  internal  IntPtr Base {
      get {return getBase();}
   }

		/// <summary>
		/// The native size is unsigned and is cast to int here; Capacity does the same with the
		/// native capacity.
		/// </summary>
		public int Count {
			get {
				return (int)size();
			}
		}

		public bool IsSynchronized {
			get {
				return false;
			}
		}

	  /// <summary>
	  /// Pass cMemoryOwn as true only when this wrapper should delete cPtr on Dispose.
	  /// </summary>
	  internal Int64Vector(IntPtr cPtr, bool cMemoryOwn) {
	    swigCMemOwn = cMemoryOwn;
	    swigCPtr = new HandleRef(this, cPtr);
	  }

	  /// <summary>
	  /// A null wrapper maps to a zero handle, so AddRange, InsertRange and SetRange pass a null
	  /// argument through to native code.
	  /// </summary>
	  internal static HandleRef getCPtr(Int64Vector obj) {
	    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
	  }

    ~Int64Vector() {
      Dispose(false);
    }

    public void Dispose() {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// The lock keeps Dispose and the finalizer from both deleting the vector. The ownership flag
    /// is cleared before the delete and the handle is zeroed after it, so repeated calls do
    /// nothing. The disposing argument is not used, so both paths do the same work.
    /// </summary>
    protected virtual void Dispose(bool disposing) {
      lock(this) {
        if (swigCPtr.Handle != IntPtr.Zero) {
          if (swigCMemOwn) {
            swigCMemOwn = false;
            PDFLPINVOKE.delete_Int64Vector(swigCPtr);
          }
          swigCPtr = new HandleRef(null, IntPtr.Zero);
        }
      }
    }

		/// <summary>
		/// this() allocates the native vector before the null check runs. Elements are appended one
		/// native call at a time.
		/// </summary>
		public Int64Vector(IEnumerable<long> c) : this() {
			if (c == null)
				throw new ArgumentNullException("c");
			foreach (long element in c) {
				this.Add(element);
			}
		}

		/// <summary>
		/// Chosen over the IEnumerable overload for collection arguments, but it fills the vector
		/// the same way.
		/// </summary>
		public Int64Vector(ICollection<long> c) : this() {
			if (c == null)
				throw new ArgumentNullException("c");
			foreach (long element in c) {
				this.Add(element);
			}
		}

		private void DisposeChildren() {
		}
		/// <summary>
		/// Takes the element count when created. If the count later differs, MoveNext returns false
		/// and clears the element. For example, with 3 elements read up to index 1, an Add makes
		/// the count 4, so the next MoveNext fails and Current throws "Collection modified."
		/// </summary>
		public sealed class Int64VectorEnumerator : System.Collections.Generic.IEnumerator<long>, global::System.Collections.IEnumerator
 , IDisposable {
		  private Int64Vector collectionRef;
		  private int currentIndex;
		  /// <summary>
		  /// Boxed copy of the current element; null means no element is available.
		  /// </summary>
		  private object currentObject;
		  private int currentSize;

		  public Int64VectorEnumerator(Int64Vector collection) {
			  collectionRef = collection;
			  currentIndex = -1;
			  currentObject = null;
			  currentSize = collectionRef.Count;
		  }

		  // Type-safe iterator Current
		  public long Current {
			  get {
				  if (currentIndex == -1)
					  throw new InvalidOperationException("Enumeration not started.");
				  if (currentIndex > currentSize - 1)
					  throw new InvalidOperationException("Enumeration finished.");
				  if (currentObject == null)
					  throw new InvalidOperationException("Collection modified.");
				  return (long)currentObject;
			  }
		  }

		  // Type-unsafe IEnumerator.Current
		  object global::System.Collections.IEnumerator.Current {
			  get {
				  return Current;
			  }
		  }

		  public bool MoveNext() {
			  int size = collectionRef.Count;
			  // To advance, the next index must be in range and the count must still match the
			  // count taken at creation.
			  bool moveOkay = (currentIndex + 1 < size) && (size == currentSize);
			  if (moveOkay) {
				  currentIndex++;
				  currentObject = collectionRef[currentIndex];
			  } else {
				  currentObject = null;
			  }
			  return moveOkay;
		  }

		  /// <summary>
		  /// Rewinds first, then throws if the count changed. The stored count is not refreshed, so
		  /// once the count has changed, every later Reset throws.
		  /// </summary>
		  public void Reset() {
			  currentIndex = -1;
			  currentObject = null;
			  if (collectionRef.Count != currentSize) {
				  throw new InvalidOperationException("Collection modified.");
			  }
		  }

		  public void Dispose() {
			  GC.SuppressFinalize(this);
		  }
	  }

		public void CopyTo(Array array) {
			CopyTo(0, array, 0, this.Count);
		}

		public void CopyTo(Array array, int arrayIndex) {
			CopyTo(0, array, arrayIndex, this.Count);
		}

		/// <summary>
		/// Checks the bounds before copying anything. For example, with Count 5, index 3 and count
		/// 3, 3+3 = 6 &gt; 5 throws. Each element is read with getitemcopy and stored through
		/// Array.SetValue, so the target array's element type must accept a long.
		/// </summary>
		public void CopyTo(int index, Array array, int arrayIndex, int count) {
			if (array == null)
				throw new ArgumentNullException("array");
			if (index < 0)
				throw new ArgumentOutOfRangeException("index", "Value is less than zero");
			if (arrayIndex < 0)
				throw new ArgumentOutOfRangeException("arrayIndex", "Value is less than zero");
			if (count < 0)
				throw new ArgumentOutOfRangeException("count", "Value is less than zero");
			if (array.Rank > 1)
				throw new ArgumentException("Multi dimensional array.");
			if (index+count > this.Count || arrayIndex+count > array.Length)
				throw new ArgumentException("Number of elements to copy is too large.");
			for (int i = 0; i < count; i++)
				array.SetValue(getitemcopy(index+i), arrayIndex+i);
		}

		global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
			return new Int64VectorEnumerator(this);
		}

		IEnumerator<long> IEnumerable<long>.GetEnumerator() {
			return new Int64VectorEnumerator(this);
		}

		public void Clear() {
			PDFLPINVOKE.Int64Vector_Clear(swigCPtr);
		}

		/// <summary>
		/// Add does not check for a pending exception, unlike Insert.
		/// </summary>
		public void Add(long x) {
			PDFLPINVOKE.Int64Vector_Add(swigCPtr, x);
		}

		private uint size() {
			uint ret = PDFLPINVOKE.Int64Vector_size(swigCPtr);
			return ret;
		}

		public void resize(uint arg0) {
			PDFLPINVOKE.Int64Vector_resize(swigCPtr, arg0);
		}

		private uint capacity() {
			uint ret = PDFLPINVOKE.Int64Vector_capacity(swigCPtr);
			return ret;
		}

		private void reserve(uint n) {
			PDFLPINVOKE.Int64Vector_reserve(swigCPtr, n);
		}

	  /// <summary>
	  /// Creates a new, empty native vector that this wrapper owns.
	  /// </summary>
	  public Int64Vector() : this(PDFLPINVOKE.new_Int64Vector__SWIG_0(), true) {
	  }

	  /// <summary>
	  /// The capacity argument is handed to the native constructor, and any rejection surfaces as
	  /// the pending exception.
	  /// </summary>
	  public Int64Vector(int capacity) : this(PDFLPINVOKE.new_Int64Vector__SWIG_1(capacity), true) {
	    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
	  }

		private long getitemcopy(int index) {
			long ret = PDFLPINVOKE.Int64Vector_getitemcopy(swigCPtr, index);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
			return ret;
		}

		private long getitem(int index) {
			long ret = PDFLPINVOKE.Int64Vector_getitem(swigCPtr, index);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
			return ret;
		}

		private void setitem(int index, long val) {
			PDFLPINVOKE.Int64Vector_setitem(swigCPtr, index, val);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

		public void AddRange(Int64Vector values) {
			PDFLPINVOKE.Int64Vector_AddRange(swigCPtr, Int64Vector.getCPtr(values));
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

		/// <summary>
		/// Returns a new vector that its wrapper owns and must dispose, or null when the native
		/// side returns a zero pointer.
		/// </summary>
		public Int64Vector GetRange(int index, int count) {
			IntPtr cPtr = PDFLPINVOKE.Int64Vector_GetRange(swigCPtr, index, count);
			Int64Vector ret = (cPtr == IntPtr.Zero) ? null : new Int64Vector(cPtr, true);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
			return ret;
		}

		public void Insert(int index, long x) {
			PDFLPINVOKE.Int64Vector_Insert(swigCPtr, index, x);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

		public void InsertRange(int index, Int64Vector values) {
			PDFLPINVOKE.Int64Vector_InsertRange(swigCPtr, index, Int64Vector.getCPtr(values));
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

		public void RemoveAt(int index) {
			PDFLPINVOKE.Int64Vector_RemoveAt(swigCPtr, index);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

		public void RemoveRange(int index, int count) {
			PDFLPINVOKE.Int64Vector_RemoveRange(swigCPtr, index, count);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

		/// <summary>
		/// Builds a new owned vector holding value count times; a zero pointer becomes null.
		/// </summary>
		public static Int64Vector Repeat(long value, int count) {
			IntPtr cPtr = PDFLPINVOKE.Int64Vector_Repeat(value, count);
			Int64Vector ret = (cPtr == IntPtr.Zero) ? null : new Int64Vector(cPtr, true);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
			return ret;
		}

		/// <summary>
		/// Unlike the ranged overload, this one does not check for a pending exception.
		/// </summary>
		public void Reverse() {
			PDFLPINVOKE.Int64Vector_Reverse__SWIG_0(swigCPtr);
		}

		public void Reverse(int index, int count) {
			PDFLPINVOKE.Int64Vector_Reverse__SWIG_1(swigCPtr, index, count);
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

		public void SetRange(int index, Int64Vector values) {
			PDFLPINVOKE.Int64Vector_SetRange(swigCPtr, index, Int64Vector.getCPtr(values));
			if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
		}

	  /// <summary>
	  /// Returns the pointer from Int64Vector_getBase unchanged; the internal Base property exposes
	  /// it.
	  /// </summary>
	  internal IntPtr getBase() {
	    IntPtr ret = PDFLPINVOKE.Int64Vector_getBase(swigCPtr);
	    return ret;
	  }

}
}
