using System;
using System.Collections;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// Growable list of objects (vector).
	/// </summary>
	internal class ibp41d : ArrayList
	{
		internal ibp41d() { }

		// Adds an item at the end.
		internal void a(object item) { Add(item); }

		// Sets the item at an index.
		internal void a(object item, int index) { this[index] = item; }

		// Removes the item at an index.
		internal void a(int index) { RemoveAt(index); }

		// The last item.
		internal object a() { return this[Count - 1]; }

		// Whether the list is empty.
		internal bool b() { return Count == 0; }

		internal object b(int index) { return this[index]; }

		// Inserts an item at an index.
		internal void b(object item, int index) { Insert(index, item); }

		// Removes the first item equal to the given one.
		internal bool b(object item) {
			int index = IndexOf(item);
			if (index < 0) return false;
			RemoveAt(index);
			return true;
		}

		internal object d(int index) { return this[index]; }

		internal object Get(int index) { return this[index]; }

		// Number of items.
		internal int c() { return Count; }

		// Sets the number of items: adds empty items or drops the last ones.
		internal void c(int size) {
			if (size < Count) {
				RemoveRange(size, Count - size);
			} else {
				while (Count < size) Add(null);
			}
		}
	}
}
