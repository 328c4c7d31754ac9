namespace nsoftware.core
{
	// public key: its encoding comes from IByteSource.c2()
	interface ibp41lg : IByteSource {
	}

	// private key: its encoding comes from IByteSource.c2()
	interface ibp41j6 : IByteSource {
	}

	// key specification handed to the key factories (ibp41jl.c / ibp41jl.d)
	interface ibp41b8 {
	}
}
