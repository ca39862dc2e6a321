/*
 * Wraps the Windows Shell.Application COM object through late-bound reflection calls. It exposes
 * just enough to open a folder by path, list its items, read item names and paths, and copy items
 * into a folder. ShellObject.NameSpace returns a FolderObject; its Items returns a
 * FolderItemsObject, which can be indexed into FolderItemObject instances or passed to another
 * folder's CopyHere. Each wrapper holds one COM reference and releases it in its own Dispose, so
 * every wrapper obtained needs disposing.
 */
using System;

namespace OnLineSK
{
	class ShellObject : IDisposable
	{
		private object shell;
		private Type tShell;

		public ShellObject()
		{
			// Throws when the ProgID is not registered.
			this.shell = Microsoft.VisualBasic.Interaction.CreateObject("Shell.Application");
			// The runtime type is cached so that each call can dispatch by member name through
			// InvokeMember.
			this.tShell = this.shell.GetType();
		}

		/// <summary>
		/// The wrapper constructor calls GetType on the shell's result, so a null result throws
		/// there.
		/// </summary>
		public FolderObject NameSpace(string str)
		{
			return new FolderObject(
				this.tShell.InvokeMember(
					"NameSpace",
					System.Reflection.BindingFlags.InvokeMethod,
					null,
					this.shell,
					new object[] { str }
				)
			);
		}

		public void Dispose()
		{
			// Releases only when the held object is a COM wrapper; the object must not be used
			// after Dispose.
			if (System.Runtime.InteropServices.Marshal.IsComObject(this.shell))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(this.shell);
		}
	}

	class FolderObject : IDisposable
	{
		private object folder;
		private Type tFolder;

		public FolderObject(object obj)
		{
			this.folder = obj;
			this.tFolder = obj.GetType();
		}

		/// <summary>
		/// items is passed as its raw COM object, and vOptions is handed to the shell unchanged.
		/// </summary>
		public void CopyHere(FolderItemsObject items, object vOptions)
		{
			this.tFolder.InvokeMember(
				"CopyHere",
				System.Reflection.BindingFlags.InvokeMethod,
				null,
				this.folder,
				new object[] { items.RawObject, vOptions }
			);
		}

		public FolderItemsObject Items()
		{
			return new FolderItemsObject(
				this.tFolder.InvokeMember(
					"Items",
					System.Reflection.BindingFlags.InvokeMethod,
					null,
					this.folder,
					null
				)
			);
		}

		public void Dispose()
		{
			if (System.Runtime.InteropServices.Marshal.IsComObject(this.folder))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(this.folder);
		}
	}

	class FolderItemsObject : IDisposable
	{
		private object folderItems;
		private Type tFolderItems;

		public FolderItemsObject(object obj)
		{
			this.folderItems = obj;
			this.tFolderItems = obj.GetType();
		}

		public int Count
		{
			get
			{
				// The property value is cast straight to int.
				return (int)this.tFolderItems.InvokeMember(
					"Count",
					System.Reflection.BindingFlags.GetProperty,
					null,
					this.folderItems,
					null
				);
			}
		}

		public FolderItemObject Item(int idx)
		{
			return new FolderItemObject(
				this.tFolderItems.InvokeMember(
					"Item",
					System.Reflection.BindingFlags.InvokeMethod,
					null,
					this.folderItems,
					new object[] { idx }
				)
			);
		}

		/// <summary>
		/// Exposes the underlying COM object so that FolderObject.CopyHere can hand it to the
		/// shell.
		/// </summary>
		public object RawObject
		{
			get
			{
				return this.folderItems;
			}
		}

		public void Dispose()
		{
			if (System.Runtime.InteropServices.Marshal.IsComObject(this.folderItems))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(this.folderItems);
		}
	}

	class FolderItemObject : IDisposable
	{
		private object folderItem;
		private Type tFolderItem;

		public FolderItemObject(object obj)
		{
			this.folderItem = obj;
			this.tFolderItem = obj.GetType();
		}

		public string Name
		{
			get
			{
				return (string)this.tFolderItem.InvokeMember(
					"Name",
					System.Reflection.BindingFlags.GetProperty,
					null,
					this.folderItem,
					null
				);
			}
		}

		public string Path
		{
			get
			{
				return (string)this.tFolderItem.InvokeMember(
					"Path",
					System.Reflection.BindingFlags.GetProperty,
					null,
					this.folderItem,
					null
				);
			}
		}


		public void Dispose()
		{
			if (System.Runtime.InteropServices.Marshal.IsComObject(this.folderItem))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(this.folderItem);
		}
	}
}
