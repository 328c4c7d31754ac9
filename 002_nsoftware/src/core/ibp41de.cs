/*
 * Reads and writes ASN.1 BER. A decoder walks either a byte array, with offset bounded by
 * offset_limit, or a stream connection; the parameterless constructor makes an encoder that
 * appends tag-length-value elements to an internal buffer. Each typed read first calls getType,
 * which consumes the identifier and length octets and leaves entry_type, entry_length and indef
 * describing the element whose contents follow. Nested elements are read through getSubBERDecoder,
 * which returns a child positioned on the contents. Once the child is consumed, finish must be
 * called so that the parent's offset moves past the element. On the encoding side, serialize wraps
 * the buffered elements in a header for this.tag, with a definite or an indefinite length.
 */
namespace nsoftware.core{using System;using System.IO;

/** ASN.1 BER decoder and encoder operating on a byte buffer or an input stream. */
internal class ibp41de {
	/**	The encoding of this decoder */
	protected internal byte[] encoding = ibp41d4.b;
	/**	current index in encoding */
	protected internal int offset = 0;
	private int rewind_index = 0;
	private int rewind_mark = 0;
	/**	index up to which the encoding may be read */
	protected internal int offset_limit = 0;
	/**	type of the entry we most recently have worked on */
	protected internal int entry_type = 0;
	/**	length of the entry we most recently read */
	protected internal int entry_length = 0;
	/**	whether the most recently read entry has an indefinite length */
	protected internal bool indef = false;
	/**	whether the decoder this one was created from was reading an indefinite length entry */
	protected internal bool parent_indef = false;
	/**	whether this is an end of block marker */
	protected internal bool eob = false;
	/// <summary>
	/// Tag written by serialize around the buffered contents, where 0 writes no header. For a
	/// sub-decoder it is the type byte of the element it was made from.
	/// </summary>
	private int tag = 0;
	/**	Output buffer for encoding */
	private nsoftware.core.j2cs.ibp41l bin_stream_w = null;
	/**	The decoder this decoder was created from */
	protected internal ibp41de decoder_wrapper_r = null;
	/**	Input stream for a wrapped decoder */
	protected internal nsoftware.core.j2cs.StreamConnection bin_stream_r = null;
	/// <summary>
	/// Stream connection handed unchanged to every sub-decoder created in stream mode.
	/// </summary>
	protected internal nsoftware.core.j2cs.StreamConnection provider = null;
	/**	whether the serialized encoding gets a definite length */
	internal bool definite_length = true;
	/**	whether the end of contents marker is written by serialize() */
	internal bool eoc_inline = false;
	/**	Holds stream length for chunked parsing purposes */
	internal int st_l = 0;

	/// <summary>
	/// Limit on the number of arcs held by getObjectID and stringToOid, which collect them in fixed
	/// arrays of this size.
	/// </summary>
	private const int max_objid_size = 255;

	/// <summary>
	/// Child decoder over the same array. parent_indef records whether the element it reads has an
	/// indefinite length, which tells hasMore and finish to expect an end-of-contents pair. For
	/// definite elements the caller narrows offset_limit afterwards.
	/// </summary>
	internal ibp41de(byte[] encoding, int tag, ibp41de src) {
		this.encoding = encoding;
		this.tag = tag;
		this.parent_indef = src.indef;
		this.offset_limit = encoding.Length;
		this.decoder_wrapper_r = src;
	}

	internal ibp41de(byte[] encoding, int tag) {
		this.encoding = encoding;
		this.tag = tag;
		this.offset_limit = encoding.Length;
	}

	internal ibp41de(byte[] encoding) {
		this.encoding = encoding;
		this.offset_limit = encoding.Length;
	}

	/// <summary>
	/// Stream-mode child: reads come from dp, and offset only counts consumed bytes, which are
	/// compared against the inherited offset_limit.
	/// </summary>
	internal ibp41de(nsoftware.core.j2cs.StreamConnection dp, nsoftware.core.j2cs.StreamConnection provider, int tag, ibp41de src) {
		this.bin_stream_r = dp;
		this.tag = tag;
		this.parent_indef = src.indef;
		this.decoder_wrapper_r = src;
		this.provider = provider;
		this.offset_limit = src.offset_limit;
	}

	internal int getTag() {
		return this.tag;
	}

	internal int peekType() {
		return this.entry_type;
	}

	internal bool hasInputStream() {
		return this.bin_stream_r != null;
	}

	internal bool atEnd() {
		return !this.hasMore();
	}

	/// <summary>
	/// Looks ahead by parsing the next header and then restoring offset, entry_length and
	/// entry_type, so a caller can loop on it before each read. It returns false at the array end,
	/// on an end-of-contents marker, or when the reader reports no more data (code 447). Inside an
	/// indefinite parent any other header counts as more. Otherwise the contents must end within
	/// the bound: offset 10, length 4 and array length 14 give 13 &lt; 14, so true.
	/// </summary>
	protected internal virtual bool hasMore() {
		int rewind = this.offset;
		int elength = this.entry_length;
		int act_type = this.entry_type;
		bool ret;
		try {
			if (this.bin_stream_r == null && this.offset >= this.offset_limit) {
				ret = false;
			} else {
				this.getType();
				if (this.eob) ret = false;
				else if (this.parent_indef) ret = true;
				else if (this.bin_stream_r == null) ret = this.offset + this.entry_length - 1 < this.encoding.Length;
				else ret = this.offset + this.entry_length - 1 < this.offset_limit;
			}
		} catch (LibraryException e) {
			// Only running out of data means there is nothing more; every other decoding error is
			// rethrown.
			if (e.b() != 447) throw;
			ret = false;
		}
		this.offset = rewind;
		this.entry_length = elength;
		this.entry_type = act_type;
		return ret;
	}

	/// <summary>
	/// Replaces the buffer with a copy of the next element's contents and resets the positions, so
	/// later reads see only that element. A length running past the array is rejected with 447.
	/// </summary>
	internal void narrowToEntry() {
		this.getType();
		if (this.offset + this.entry_length > this.encoding.Length) throw new LibraryException(447, "No more data.");
		byte[] newbuf = new byte[this.entry_length];
		nsoftware.core.j2cs.ibp41o.a(this.encoding, this.offset, newbuf, 0, this.entry_length);
		this.encoding = newbuf;
		this.offset_limit = this.entry_length;
		this.rewind_mark = this.rewind_index = this.offset = 0;
	}

	/**
	 * Converts an object identifier to its dotted string form.
	 */
	internal static string oidToString(int[] value) {
		System.Text.StringBuilder ret = new System.Text.StringBuilder();
		int lastindex = value.Length;
		for (int i = 0; i < lastindex; ++i) {
			// Each arc is printed as an unsigned 32-bit value, so an int holding a negative number
			// appears as its value plus 2^32.
			ret.Append((long)((uint)value[i]));
			if (i < lastindex - 1) ret.Append('.');
		}
		return ret.ToString();
	}

	/// <summary>
	/// Reads the next element's contents, joining the segments when its length is indefinite, and
	/// wraps them in a fresh array decoder whose tag is that element's type byte.
	/// </summary>
	internal ibp41de decap() {
		return new ibp41de(getEncoding(), this.entry_type);
	}

	/**
	* Returns an INTEGER value of at most 4 bytes.
	*/
	internal int getInteger() {
		this.getType();
		int res;
		// Contents longer than four bytes would not fit into an int, so they are rejected with
		// 446.
		if (this.entry_length > 4) throw new LibraryException(446, "Error decoding.");
		// A set top bit in the first contents byte starts res at -1 so that the shifts
		// sign-extend: contents FF 7F give (-1<<8)|FF = -1, then (-1<<8)|7F = -129.
		res = (this.peekUnsigned() & 128) != 0 ? -1 : 0;
		for (int i = 0; i < this.entry_length; i++) res = (res << 8) | this.readUnsigned();
		return res;
	}

	/**
	* Returns the contents of the next element in a new sub-decoder.
	*/
	protected internal virtual ibp41de getSubBERDecoder() {
		// The child starts at this decoder's current offset, which after getType is the first
		// contents byte. This decoder's own offset is not advanced here; the child's finish sets
		// it. For an indefinite element no limit is narrowed, and the child stops at the
		// end-of-contents marker instead.
		this.getType();
		ibp41de ret = null;
		if (this.bin_stream_r == null) ret = new ibp41de(this.encoding, this.entry_type, this); else ret = new ibp41de(this.bin_stream_r, this.provider, this.entry_type, this);
		ret.offset = this.offset;
		if (!this.indef) ret.offset_limit = this.offset + this.entry_length;
		return ret;
	}

	/// <summary>
	/// Call this after the child's last element. It fails with 446 if elements remain. When the
	/// element was indefinite, it steps over the two end-of-contents bytes, also consuming them
	/// from the stream. Finally it copies the offset into the parent decoder.
	/// </summary>
	protected internal virtual void finish() {
		if (!this.atEnd()) throw new LibraryException(446, "Error decoding.");
		if (this.parent_indef) {
			this.offset += 2;
			if (this.bin_stream_r != null) {
				try {
					this.read();
					this.read();
				} catch (System.Exception e) {
					throw new LibraryException(e);
				}
			}
		}
		if (this.decoder_wrapper_r != null) {
			this.decoder_wrapper_r.offset = this.offset;
		}
	}

	/// <summary>
	/// Any stream failure is wrapped in LibraryException. peekUnsigned and readUnsigned catch that,
	/// try one more read, and report 447 if it fails too.
	/// </summary>
	protected internal virtual int read() {
		try {
			return this.bin_stream_r.ca();
		} catch (System.Exception e) {
			throw new LibraryException(e);
		}
	}

	internal byte[] getEncoding() {
		this.getType();
		if (!this.indef) {
			// In stream mode the bound is offset_limit; in array mode it is the full array length.
			// Definite contents are copied and the offset is moved past them.
			if (this.offset + this.entry_length > (this.bin_stream_r != null ? this.offset_limit : this.encoding.Length)) throw new LibraryException(447, "No more data.");
			byte[] value = new byte[this.entry_length];
			if (this.bin_stream_r != null) {
				for (int i = 0; i < this.entry_length; i++) {
					try {
						value[i] = (byte)this.read();
					} catch (System.Exception e) {
						throw new LibraryException(e);
					}
				}
			} else {
				nsoftware.core.j2cs.ibp41o.a(this.encoding, this.offset, value, 0, this.entry_length);
			}
			this.offset += this.entry_length;
			return value;
		} else {
			if ((this.entry_type | 32) == 0) throw new LibraryException(446, "Error decoding.");
			// Backs up over the two header bytes just read (the type byte and 0x80), so that
			// getSubBERDecoder reads the header again and yields a child whose parent_indef is
			// set. Segment contents are then concatenated: 24 80 04 02 AA BB 04 01 CC 00 00 yields
			// AA BB CC, and finish moves this offset past the trailing 00 00.
			this.offset -= 2;
			if (this.bin_stream_r != null) {
				try {
					this.bin_stream_r.b9(-2L);
				} catch (System.Exception e) {
					throw new LibraryException(e);
				}
			}
			ibp41de wrapped = this.getSubBERDecoder();
			ByteBuffer baos = new ByteBuffer();
			while (wrapped.hasMore()) baos.e(wrapped.getEncoding());
			wrapped.finish();
			return baos.f();
		}
	}

	internal byte[] getBitString() {
		byte[] encoding = this.getEncoding();
		// The first contents byte counts the unused bits in the last byte, so empty contents or a
		// count above 7 are rejected. The count byte stays in the returned array.
		if (this.entry_length == 0 || encoding[0] > 7) throw new LibraryException(446, "Error decoding.");
		return encoding;
	}

	internal string getObjectIDString() {
		return ibp41de.oidToString(this.getObjectID());
	}

	/// <summary>
	/// Decodes base-128 arcs: each byte adds its low seven bits, and a set top bit means another
	/// byte follows. Arcs are stored from index 1 so that the first one, which packs two arcs as
	/// 40*x+y, can be split into indexes 0 and 1 at the end. Contents 2A 86 48 give 42 and
	/// (6&lt;&lt;7)+72 = 840, hence 1.2.840.
	/// </summary>
	internal int[] getObjectID() {
		int subid;
		int loopme = 1;
		int[] subidentifiers = new int[ibp41de.max_objid_size];
		this.getType();
		if (this.entry_length == 0) throw new LibraryException(446, "Error decoding.");
		int entrylength = this.entry_length;
		while (entrylength > 0) {
			subid = 0;
			int c;
			do {
				c = this.readUnsigned();
				// Refuses an arc whose next seven-bit shift would push set bits out of the 32-bit
				// value.
				if ((subid & 0xFE000000L) != 0L) throw new LibraryException(446, "Error decoding: subidentifier too loong.");
				subid = (subid << 7) + (c & -129);
				entrylength--;
			} while ((c & 128) != 0);
			// Index 0 is reserved, so at most 254 encoded arcs fit.
			if (loopme == ibp41de.max_objid_size) throw new LibraryException(446, "Error decoding: MaxObjID value (" + ibp41de.max_objid_size + ") has been reached.");
			subidentifiers[loopme++] = subid;
		}
		int[] retValue = new int[loopme];
		nsoftware.core.j2cs.ibp41o.a(subidentifiers, 0, retValue, 0, loopme);
		subid = retValue[1];
		retValue[0] = subid / 40;
		retValue[1] = subid % 40;
		return retValue;
	}

	internal void fromNull() {
		this.getType();
		// A NULL element must have a contents length of zero; any other length is rejected.
		if (this.entry_length != 0) throw new LibraryException(446, "Error decoding: malformed NULL.");
	}

	/// <summary>
	/// Returns the next byte without consuming it, or -1 when none can be read.
	/// </summary>
	internal int peekByte() {
		try {
			return this.peekUnsigned();
		} catch (LibraryException) {
			return -1;
		}
	}

	internal void getType() {
		this.entry_type = this.readUnsigned();
		// Low five bits of 11111 mark the high-tag-number form, whose tag continues over further
		// bytes; it is rejected with code 305.
		if ((this.entry_type & 31) == 31) throw new LibraryException(305, "Unsupported version.");
		this.getLength();
	}

	internal void getLength() {
		int length = this.readUnsigned();
		// A type octet and a length octet that are both zero, ignoring bit 0x20, form the
		// end-of-contents marker. In that case entry_length and indef keep their previous values.
		this.eob = (this.entry_type & -33) == 0 && (length & -33) == 0;
		if (this.eob) return;
		// Long form: the low seven bits count the length octets that follow. A lone 0x80 means an
		// indefinite length, and more than four octets are rejected. For example, 82 01 00 gives
		// 256.
		if ((length & 128) > 0) {
			length = (byte)(length & -129);
			this.indef = length == 0;
			if (this.indef) return;
			if (length > 4) throw new LibraryException(446, "Error decoding.");
			this.entry_length = 0;
			for (int i = 0; i < length; i++) this.entry_length = (this.entry_length << 8) | this.readUnsigned();
		} else {
			this.indef = false;
			this.entry_length = length;
		}
	}

	/// <summary>
	/// In stream mode the byte is read and the stream moved back one position. If the read or the
	/// move throws, one more read is tried and its byte returned without moving back; a second
	/// failure becomes 447. In array mode the offset stays where it is.
	/// </summary>
	protected internal virtual int peekUnsigned() {
		if (this.bin_stream_r != null) {
			try {
				int ret = (this.read() & 255);
				this.bin_stream_r.b9(-1L);
				return ret;
			} catch (System.Exception) {
				try {
					return (this.read() & 255);
				} catch (System.Exception) {
					throw new LibraryException(447, "No more data.");
				}
			}
		} else {
			if (this.offset >= this.offset_limit) throw new LibraryException(447, "No more data.");
			return (this.encoding[this.offset] & 255);
		}
	}

	internal int readUnsigned() {
		if (this.bin_stream_r != null) {
			try {
				// The offset is counted before reading so that in stream mode it tracks consumed
				// bytes for hasMore, getEncoding and finish.
				this.offset++;
				return (this.read() & 255);
			} catch (System.Exception) {
				try {
					return (this.read() & 255);
				} catch (System.Exception) {
					throw new LibraryException(447, "No more data.");
				}
			}
		} else {
			if (this.offset >= this.offset_limit) throw new LibraryException(447, "No more data.");
			return (this.encoding[this.offset++] & 255);
		}
	}

	/// <summary>
	/// Encoder: elements are appended to bin_stream_w, and serialize produces the result.
	/// </summary>
	internal ibp41de() {
		this.bin_stream_w = new nsoftware.core.j2cs.ibp41l();
	}

	/**
	 * Converts a dotted string into an object identifier.
	 */
	internal static int[] stringToOid(string ipaddress) {
		// Every run of digits becomes one arc and any other characters act as separators, so
		// "1.2.840" and "1 2 840" both give {1, 2, 840}. Text without digits gives an empty array.
		// Each run is parsed as a long and narrowed to int.
		int[] dip = new int[ibp41de.max_objid_size];
		int count = 0, startindex = 0, endindex = 0;
		int l = ipaddress.Length;
		while (endindex < l) {
			for (startindex = endindex; (startindex < l) && (!(char.IsDigit(ipaddress[startindex]))); startindex++) { }
			for (endindex = startindex; (endindex < l) && (char.IsDigit(ipaddress[endindex])); endindex++) { }
			if (startindex != endindex) {
				dip[count++] = (int)(long.Parse(TextUtil.a(ipaddress, startindex, endindex)));
			}
		}
		int[] cip = new int[count];
		nsoftware.core.j2cs.ibp41o.a(dip, 0, cip, 0, count);
		return cip;
	}

	internal void setTag(int tag) {
		this.tag = tag;
	}

	/// <summary>
	/// Adds already encoded bytes to the buffer and adds length to st_l. Once a call passes
	/// definite as false, definite_length stays false and eoc_inline keeps that call's value,
	/// because later calls only change them while definite_length is still true.
	/// </summary>
	internal void append(byte[] data, bool definite, int length, bool eocInline) {
		try {
			if (this.definite_length) {
				this.definite_length = definite;
				this.eoc_inline = eocInline;
			}
			this.bin_stream_w.ci(data);
			this.st_l += length;
		} catch (System.IO.IOException e) {
			throw new LibraryException((System.Exception)e);
		}
	}

	internal void toInteger(int value) {
		this.encodeInteger(value, 2);
	}

	internal void toNull() {
		this.toTaggedEmpty(5);
	}

	internal void toObjectId(string oid, int type) {
		this.encodeObjectId(stringToOid(oid), type);
	}

	internal void toObjectId(string oid) {
		this.encodeObjectId(stringToOid(oid), 6);
	}

	internal void setSequenceTag() {
		this.tag = 48;
	}

	/**
	 * Appends a minimal two's complement integer element of the given type to the byte buffer.
	 */
	internal void encodeInteger(int value, int type) {
		// Drops leading bytes while the top nine bits are all zeros or all ones, since such a byte
		// only repeats the sign of the next one; at least one byte remains. So 127 encodes as 7F,
		// 128 as 00 80, and -129 as FF 7F.
		long signmask = 0xFF800000L;
		int tmp_tl = 4;
		while (((value & signmask) == 0L || (value & signmask) == signmask) && tmp_tl > 1) {
			tmp_tl--;
			value <<= 8;
		}
		try {
			selfEncTL(this.bin_stream_w, type, tmp_tl);
		} catch (System.IO.IOException e) {
			throw new LibraryException((System.Exception)e);
		}
		while (tmp_tl > 0) {
			// Writes the remaining bytes from the most significant end, shifting each one into the
			// top position.
			this.bin_stream_w.cm((byte)((uint)value >> 24));
			value <<= 8;
			tmp_tl--;
		}
	}

	internal void toTagged(byte[] in_t, int ivntt) {
		if (in_t == null) throw new LibraryException(445, "Error encoding.");
		try {
			selfEncTL(this.bin_stream_w, ivntt, in_t.Length);
			this.bin_stream_w.ci(in_t);
		} catch (System.IO.IOException e) {
			throw new LibraryException((System.Exception)e);
		}
	}

	/**
	 * Appends a bit string element for input tag to byte buffer.
	 */
	internal void toTaggedBitString(byte[] in_t, int ivntt) {
		// Works like toTagged, but the contents must start with an unused-bit count from 0 to 7;
		// null or empty input is refused with 445.
		bool outif = (!(in_t != null && in_t.Length != 0) || (in_t[0] > 7));
		if (outif) throw new LibraryException(445, "Error encoding.");
		this.toTagged(in_t, ivntt);
	}

	/**
	 * Appends zero-length element for input tag to byte buffer.
	 */
	internal void toTaggedEmpty(int ivntt) {
		try {
			selfEncTL(this.bin_stream_w, ivntt, 0);
		} catch (System.IO.IOException e) {
			throw new LibraryException((System.Exception)e);
		}
	}

	/// <summary>
	/// The first two arcs go out as one byte, 40*x+y; a lone arc writes 0 and is skipped. Every
	/// further arc is written in base 128, high groups first, with the top bit set on all but the
	/// last byte. For example, 840 becomes 86 48: the highest non-empty group is bits 7 to 13, so
	/// 6|0x80 is written, then 840 &amp; 127 = 72.
	/// </summary>
	private void encodeObjectId(int[] encoding, int type) {
		int count = encoding.Length;
		int loopme = 0;
		uint subidentifier, compositeMask, indexmask1;
		int tmp_tl, selectbit;
		nsoftware.core.j2cs.ibp41l bos = new nsoftware.core.j2cs.ibp41l();
		byte[] bytestream;
		if (count < 2) {
			bos.cm(0);
			loopme++;
		} else {
			bos.cm(40 * encoding[0] + encoding[1]);
			loopme += 2;
		}
		while (loopme < count) {
			subidentifier = (uint)encoding[loopme++];
			if (subidentifier < 127u) {
				bos.cg(subidentifier);
			} else {
				compositeMask = 127u; tmp_tl = 0;
				indexmask1 = 127u; selectbit = 0;
				// Finds the highest seven-bit group that has a set bit; its mask and shift are
				// kept in compositeMask and tmp_tl.
				while (indexmask1 != 0u) {
					if ((subidentifier & indexmask1) != 0u) { compositeMask = indexmask1; tmp_tl = selectbit; }
					indexmask1 <<= 7;
					selectbit += 7;
				}
				while (compositeMask != 127u) {
					// The top group mask, 127 shifted by 28, is cut to four bits by the 32-bit
					// width, so shifting it right by 7 covers only part of the next group. This
					// line widens it to the full seven bits, which is 127 shifted by 21.
					if (compositeMask == 31457280u) compositeMask = 266338304u;
					bos.cg(((subidentifier & compositeMask) >> tmp_tl) | 128u);
					compositeMask >>= 7;
					tmp_tl -= 7;
				}
				bos.cg(subidentifier & compositeMask);
			}
		}
		bytestream = bos.a();
		try {
			selfEncTL(this.bin_stream_w, type, bytestream.Length);
			this.bin_stream_w.ci(bytestream);
		} catch (System.IO.IOException e) {
			throw new LibraryException((System.Exception)e);
		}
	}

	/// <summary>
	/// Writes one type byte followed by the length in BER form.
	/// </summary>
	private static void selfEncTL(nsoftware.core.j2cs.StreamConnection divntt, int type, int value) { divntt.cm(type); encLen(divntt, value); }

	/// <summary>
	/// Writes the type byte followed by 0x80, the indefinite-length marker.
	/// </summary>
	private static void toTaggedEmptyOctectdp(nsoftware.core.j2cs.StreamConnection divntt, int type) { divntt.cm(type); divntt.cm(128); }

	/// <summary>
	/// Uses the short form below 128. Otherwise it writes 0x80 plus the count of significant bytes,
	/// then those bytes high first: 300 becomes 82 01 2C.
	/// </summary>
	private static void encLen(nsoftware.core.j2cs.StreamConnection divntt, int value) {
		if (value < 128) {
			divntt.cm(value);
		} else {
			int tmp_tl = 0;
			for (int i = 0; i < 4; i++) if ((value >> (8 * i)) != 0) tmp_tl = i + 1;

			divntt.cm(tmp_tl | 128);
			for (int i = tmp_tl; i > 0; i--) divntt.cg((uint)((value >> (8 * i - 8)) & 255));
		}
	}

	internal bool isDefiniteLength() {
		return this.definite_length;
	}

	internal int getStLength() {
		return this.st_l;
	}

	internal void setDefiniteLength(bool value) {
		this.definite_length = value;
	}

	internal bool hasInlineEoc() {
		return this.eoc_inline;
	}

	/// <summary>
	/// With a nonzero tag the buffered contents are wrapped in that tag's header. The length is
	/// either definite, taken from the buffer, or the indefinite marker. With an indefinite length,
	/// two zero end-of-contents bytes are appended when eoc_inline is set; otherwise two bytes are
	/// added to st_l. A zero tag returns the contents unwrapped.
	/// </summary>
	internal byte[] serialize() {
		if (this.tag != 0) {
			nsoftware.core.j2cs.ibp41l bos = new nsoftware.core.j2cs.ibp41l();
			try {
				if (this.definite_length) selfEncTL(bos, this.tag, (int)(this.bin_stream_w.c())); else {
					toTaggedEmptyOctectdp(bos, this.tag);
					if (!this.eoc_inline) this.st_l += 2;
				}
				bos.ci(this.bin_stream_w.a());
				if (!this.definite_length && this.eoc_inline) bos.ci(new byte[2]);
				return bos.a();
			} catch (System.IO.IOException e) {
				throw new LibraryException((System.Exception)e);
			}
		}
		return this.bin_stream_w.a();
	}
	// Short names under which the ASN.1 classes call this codec.
	internal void a(byte[] data, bool definite, int length, bool eocInline) { append(data, definite, length, eocInline); }
	internal void a(int value, int type) { encodeInteger(value, type); }
	internal void a(string oid, int type) { toObjectId(oid, type); }
	internal void a(byte[] value, int type) { toTaggedBitString(value, type); }
	internal string a() { return getObjectIDString(); }
	internal void a(bool value) { setDefiniteLength(value); }
	internal byte[] aa() { return getBitString(); }
	internal void b(int tag) { setTag(tag); }
	internal void b(byte[] value, int type) { toTagged(value, type); }
	internal void b(string oid) { toObjectId(oid); }
	internal byte[] c() { return getEncoding(); }
	internal void c(int value) { toInteger(value); }
	internal int d() { return peekByte(); }
	internal void h() { toNull(); }
	internal byte[] i() { return serialize(); }
	internal ibp41de j() { return decap(); }
	internal bool m() { return isDefiniteLength(); }
	internal bool n() { return atEnd(); }
	internal bool o() { return hasInlineEoc(); }
	internal int p() { return getInteger(); }
	internal void q() { getType(); }
	internal int r() { return getStLength(); }
	internal int t() { return peekType(); }
	internal void u() { setSequenceTag(); }
	internal bool v() { return hasInputStream(); }
	internal ibp41de x() { return getSubBERDecoder(); }
	internal int y() { return getTag(); }
	internal void z() { finish(); }
}
}
