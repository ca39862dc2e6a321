/*
 * Wraps a COM object and calls its methods and properties by name through Type.InvokeMember, using
 * the type captured by Attach. Dispose releases the object once with Marshal.ReleaseComObject.
 * There is no finalizer, so the object is released only when Dispose is called.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
namespace SBAddCmt
{
    public class LateBindComObj : IDisposable
    {
        private bool disposed;
        public object objCom;
        public Type typeCom;
        public LateBindComObj()
        {
        }
        public LateBindComObj(object obj)
        {
            this.Attach(obj);
        }
        public void Attach(object obj)
        {
            // A null argument leaves any previously attached object and type in place.
            if (obj != null)
            {
                this.typeCom = obj.GetType();
                this.objCom = obj;
            }
        }
        /// <summary>
        /// Drops both references without releasing the object, so a later Dispose releases nothing
        /// and the caller becomes responsible for the object.
        /// </summary>
        public void Detach()
        {
            this.typeCom = null;
            this.objCom = null;
        }
        public void Dispose()
        {
            this.Dispose(true);
        }
        protected virtual void Dispose(bool disposing)
        {
            // The disposed flag makes repeated calls do nothing; the object is released only when
            // one is still attached.
            if (!this.disposed)
            {
                if (this.objCom != null)
                {
                    global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.objCom);
                }
                this.objCom = null;
                this.disposed = true;
            }
        }
        /// <summary>
        /// This does the same as InvokeMethod. Both need a prior Attach with a non-null object,
        /// because typeCom is otherwise null.
        /// </summary>
        public object InvokeMethodParams(string name, params object[] para)
        {
            object result = this.typeCom.InvokeMember(name, BindingFlags.InvokeMethod, null, this.objCom, para);
            return result;
        }
        public object InvokeMethod(string name, params object[] var)
        {
            object result = this.typeCom.InvokeMember(name, BindingFlags.InvokeMethod, null, this.objCom, var);
            return result;
        }
        public void PutProperty(string name, object var)
        {
            // The single value is wrapped in a one-element argument array, as the property setter
            // expects.
            this.typeCom.InvokeMember(name, BindingFlags.SetProperty, null, this.objCom, new object[]
			{
				var
			});
        }
        public object GetProperty(string name)
        {
            object result = this.typeCom.InvokeMember(name, BindingFlags.GetProperty, null, this.objCom, null);
            return result;
        }
    }
}
