/*
 * Configures a GatewayConfig for an XML endpoint. a is 46 and b holds the HTTPS address. c names
 * request elements by path and d locates reply fields by path. g, h and i hold service names,
 * codes and an accepting decision value.
 */
using ibp41bb = nsoftware.core.GatewayConfig;
namespace nsoftware.core {
  internal class ibp41et : ibp41bb {
    public ibp41et() 
        : base() {
      this.a = 46;
      this.b = "https://ics2ws.ic3.com/commerce/1.x/transactionProcessor/";
      // Slots line up with the other configs. For example, slot 0 holds the routing field and slot
      // 25 holds the amount. "NULL" marks a field with no element, and the last slot is empty.
      this.c = new string[30] {"check/bankTransitNumber", "check/accountNumber", "check/accountType", "NULL", "check/fullName", "check/checkNumber", "billTo/driversLicenseNumber", "billTo/driversLicenseState", "billTo/dateOfBirth", "billTo/ssn", "billTo/companyTaxID", "billTo/street1", "billTo/city", "billTo/country", "billTo/email", "NULL", "billTo/firstName", "billTo/customerID", "billTo/lastName", "billTo/phoneNumber", "billTo/state", "billTo/postalCode", "merchantReferenceCode", "merchantID", "password", "purchaseTotals/grandTotalAmount", "NULL", "NULL", "debitRequestID", ""};
      // Every path starts at /Envelope/Body and covers either a replyMessage field or the Fault
      // code and string.
      this.d = new string[10] {"/Envelope/Body/replyMessage/decision", "/Envelope/Body/replyMessage/reasonCode", "NULL", "/Envelope/Body/replyMessage/ecDebitReply/avsCode", "/Envelope/Body/replyMessage/requestID", "/Envelope/Body/replyMessage/merchantReferenceCode", "/Envelope/Body/replyMessage/ecCreditReply/processorResponse", "/Envelope/Body/replyMessage/ecDebitReply/processorResponse", "/Envelope/Body/Fault/faultcode", "/Envelope/Body/Fault/faultstring"};
      this.e = new string[0] {};
      this.f = 0;
      this.g = new string[2] {"ecDebitService", "ecCreditService"};
      this.h = new string[2] {"C", "S"};
      // Only the first of the four slots is set.
      this.i = new string[4] {"ACCEPT", null, null, null};
      this.j = null;
    }
  }
}
