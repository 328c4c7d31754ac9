/*
 * Holds one encrypted key bag together with the local key id and friendly name taken from its bag
 * attributes.
 */
using System;

/****************************************************************
 * Internal PKCS#12 Representation
 */

namespace nsoftware.core 
{
internal class Pkcs12KeyEntry 
{
	internal String localKeyId = ibp41d4.hx;
	internal String friendlyName = ibp41d4.hx;
	internal EncryptedPrivateKeyInfo keyBag = null;
}
}
