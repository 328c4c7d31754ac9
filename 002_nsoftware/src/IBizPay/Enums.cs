namespace nsoftware.IBizPay {
	// Only the members the library and its callers name; each value is the int the core stores for it.

	public enum TCardTypes {
		ctUnknown = 0
	}

	public enum TCVVIndicators {
		cvNotSet = 0,
		cvviProvided = 1
	}

	public enum IchargeGateways {
		gwNoGateway = 0
	}

	public enum EcheckGateways {
		gwNoGateway = 0
	}

	public enum CertStoreTypes {
		cstUser = 0,
		cstLocalMachine = 1,
		cstPFXFile = 2,
		cstPFXBlob = 3
	}

	public enum AccountTypes {
		acctChecking = 0
	}

	public enum ProxySSLTypes {
		psAutomatic = 0
	}

	public enum ProxyAuthSchemes {
		authBasic = 0
	}

	public enum CardvalidatorCardTypes {
		vctUnknown = 0
	}

	public enum CardvalidatorTrackTypes {
		ttUnknown = 0
	}

	public enum AchconverterVerifyModes {
		vmValidateTotals = 0
	}
}
