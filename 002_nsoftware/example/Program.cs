using System;
using nsoftware.IBizPay;

// Uses the library as a caller would: loads the certificate file named on the command line and
// prints its fields, then calls the methods of each component, which without a runtime licence
// refuse the call.
class Program {
    static int Main(string[] args) {
        if (args.Length != 1) {
            Console.Error.WriteLine("usage: IBizPayExample.exe <certificate file>");
            return 2;
        }
        try {
            Certificate cert = new Certificate(args[0]);
            Console.WriteLine("Certificate " + args[0]);
            Console.WriteLine("  Subject:         " + cert.Subject);
            Console.WriteLine("  Issuer:          " + cert.Issuer);
            Console.WriteLine("  Serial number:   " + cert.SerialNumber);
            Console.WriteLine("  Valid from:      " + cert.EffectiveDate);
            Console.WriteLine("  Valid to:        " + cert.ExpirationDate);
            Console.WriteLine("  Signature:       " + cert.SignatureAlgorithm);
            Console.WriteLine("  Public key bits: " + cert.PublicKeyLength);
            Console.WriteLine("  SHA-1 thumbprint:" + cert.ThumbprintSHA1);
        } catch (IBizPayException e) {
            Console.Error.WriteLine("Certificate " + args[0] + " not loaded: " + e.Message);
            return 1;
        }

        using (Icharge card = new Icharge()) {
            card.Card = new EPCardType("4111111111111111", 12, 2030, "123");
            card.TransactionAmount = "1.00";
            Call("Icharge.Sale", () => card.Sale());
            Call("Icharge.AuthOnly", () => card.AuthOnly());
            Call("Icharge.Capture", () => card.Capture("1000", "1.00"));
            Call("Icharge.VoidTransaction", () => card.VoidTransaction("1000"));
        }
        using (Echeck check = new Echeck()) {
            check.Bank = new EPBank("011000015", "123456789", AccountTypes.acctChecking);
            check.TransactionAmount = "1.00";
            Call("Echeck.Authorize", () => check.Authorize());
            Call("Echeck.Credit", () => check.Credit("1000", "1.00"));
        }
        using (Cardvalidator validator = new Cardvalidator()) {
            validator.CardNumber = "4111111111111111";
            Call("Cardvalidator.ValidateCard", () => validator.ValidateCard());
        }
        using (Achconverter ach = new Achconverter()) {
            ach.InputString = "<ACHFile/>";
            Call("Achconverter.ConvertXML", () => ach.ConvertXML());
            Call("Achconverter.ConvertACH", () => ach.ConvertACH());
        }
        using (Threedsecure secure = new Threedsecure()) {
            Call("Threedsecure.RequestCardRanges", () => secure.RequestCardRanges());
            Call("Threedsecure.VerifyEnrollment", () => secure.VerifyEnrollment());
            Call("Threedsecure.GetAuthenticationPacket", () => secure.GetAuthenticationPacket());
            Call("Threedsecure.CheckAuthenticationResponse", () => secure.CheckAuthenticationResponse(""));
        }
        return 0;
    }

    static void Call(string name, Action call) {
        try {
            call();
            Console.WriteLine(name + ": done");
        } catch (Exception e) {
            Console.WriteLine(name + ": " + e.GetType().Name + ": " + e.Message);
        }
    }
}
