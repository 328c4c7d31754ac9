/*
 * Thirteen classes derive from ibp41kt, and each does all its work in a parameterless constructor
 * that fills the inherited fields a through k with fixed values. The classes share one layout:
 * fixed-length arrays whose positions line up across classes, so index 2 of c names a card-number
 * field in every class that has one, and index 0 of d holds a status or result name. Slots a class
 * does not use in c, d and g hold the four-letter string "NULL". In i, j and k, unused entries are
 * null references, or the whole array is null. No code shown here reads these fields back.
 */
using System;
using nsoftware.core;
namespace nsoftware.core {
    /// <summary>
    /// Each constructor assigns every field from a to k, so a new class of this kind should set all
    /// eleven to keep the shape the others share. h is always a one-element array whose single slot
    /// stays null.
    /// </summary>
    internal class EchoGateway : ibp41kt {
        public EchoGateway() {
            // a takes a distinct integer in each class, running from 23 to 35 in the order the
            // classes appear here.
            a = 23;
            b = "https://wwws.echo-inc.com/scripts/INR200.EXE";
            // c always has 28 slots. Indexes 0 and 1 carry expiry month and year names, 2 the card
            // number, 3 the security code, 4 to 14 address and contact names, 18 the amount and 20
            // the transaction type. Index 21 is "NULL" in every class except the one whose slots
            // are all empty strings.
            c = new string[28] { 
                "ccexp_month", "ccexp_year", "cc_number", "cnp_security", "billing_address1", "billing_city", "billing_country", "billing_email", "billing_fax", "billing_first_name", 
                "NULL", "billing_last_name", "billing_phone", "billing_state", "billing_zip", "merchant_trace_nbr", "merchant_echo_id", "merchant_pin", "grand_total", "product_description", 
                "transaction_type", "NULL", "NULL", "NULL", "NULL", "authorization", "order_number", "debug" };
            // d always has 10 slots. Index 0 holds a status name, 2 an authorization code, 3 an
            // address-check name and 4 a transaction or order reference, matching the positions
            // the other classes use.
            d = new string[10] { "status", "NULL", "auth_code", "avs_result", "order_number", "merchant_trace_nbr", "security_result", "term_code", "decline_code", "NULL" };
            // e alternates names and values in pairs: here order_type goes with S and counter with
            // 1.
            e = new string[4] { "order_type", "S", "counter", "1" };
            // f equals half the length of e in every class, so the 4 entries here give 2. Changing
            // e means changing f to match.
            f = 2;
            // g always has 7 slots. Here DS appears at both index 2 and index 5, so both positions
            // yield the same text.
            g = new string[7] { "EV", "AV", "DS", "CR", "NULL", "DS", "AD" };
            h = new string[1];
            // i keeps its set entries at the front and fills the rest with null references. Here
            // only index 0 is set.
            i = new string[4] { "G", null, null, null };
            j = null;
            // k, when present, has two entries. Here the first is an empty string and the second
            // is C.
            k = new string[2] { "", "C" };
        }
    }
    internal class EClinxGateway : ibp41kt {
        public EClinxGateway() {
            a = 24;
            b = "https://www.eclinx.com/secure/external/Externalauthxml.asp";
            c = new string[28] { 
                "ExpireMM", "ExpireYY", "CreditCardNo", "CVV", "ShipToStreet", "NULL", "NULL", "Email", "NULL", "NULL", 
                "CustCode", "NULL", "PhoneNo", "NULL", "ShipToZip", "invoiceNo", "MerchId", "Pwd", "TotalAmt", "ItemDesc1", 
                "AuthType", "NULL", "TranNum", "CVVInd", "NameOnCard", "NULL", "OrigTranNum", "NULL" };
            d = new string[10] { "Status", "AuthMsg", "AuthCode", "AVS", "TranNum", "NULL", "NULL", "ReturnCode", "NULL", "NULL" };
            // Six name/value pairs, so f below is 6.
            e = new string[12] { "DbCr", "D", "CardPresent", "0", "CustomerPresent", "0", "TerminalCap", "2", "POSEntry", "3", "URL", "x" };
            f = 6;
            g = new string[7] { "B", "A", "C", "C", "NULL", "NULL", "NULL" };
            h = new string[1];
            // All four slots of i are filled here, unlike most classes.
            i = new string[4] { "A", "V", "C", "M" };
            // j, when present, has four entries. Here the first is an empty string, followed by 1,
            // 2 and 9.
            j = new string[4] { "", "1", "2", "9" };
            k = null;
        }
    }
    internal class TrustCommerceGateway : ibp41kt {
        public TrustCommerceGateway() {
            a = 25;
            b = "https://vault.trustcommerce.com/trans/";
            c = new string[28] { 
                "exp", "NULL", "cc", "cvv", "address1", "city", "country", "email", "NULL", "NULL", 
                "NULL", "NULL", "phone", "state", "zip", "ticket", "custid", "password", "amount", "NULL", 
                "action", "NULL", "NULL", "cvvstatus", "name", "offlineauthcode", "transid", "demo" };
            // d here fills indexes 8 and 9 with names instead of "NULL".
            d = new string[10] { "status", "declinetype", "authcode", "avs", "transid", "NULL", "cvv", "NULL", "error", "offenders" };
            e = new string[4] { "media", "cc", "avs", "y" };
            f = 2;
            // sale appears at both index 0 and index 5 of g.
            g = new string[7] { "sale", "preauth", "postauth", "credit", "void", "sale", "NULL" };
            h = new string[1];
            // Two leading values are set in i, and the other two slots are null.
            i = new string[4] { "accepted", "approved", null, null };
            // j holds words here rather than the digits several other classes use.
            j = new string[4] { "", "present", "illegible", "notpresent" };
            k = new string[2] { "n", "y" };
        }
    }
    internal class PsiGateGateway : ibp41kt {
        public PsiGateGateway() {
            a = 26;
            b = "https://order.psigate.com/order.asp";
            // Index 22 and index 26 both carry OrderId, so the two positions share one name.
            c = new string[28] { 
                "CardExpMonth", "CardExpYear", "CardNumber", "CardIDNumber", "Baddress1", "Bcity", "Bcountry", "Email", "Fax", "NULL", 
                "UserID", "NULL", "Phone", "Bstate", "Bpostalcode", "NULL", "StoreKey", "NULL", "FullTotal", "Comments", 
                "CardAction", "NULL", "OrderId", "NULL", "Bname", "CardAuthNumber", "OrderId", "TestResult" };
            // Entries in d here are slash-separated paths under Result rather than plain names,
            // like the paths in the next two classes.
            d = new string[10] { "/Result/Approved", "/Result/ErrMsg", "/Result/CardAuthNumber", "/Result/AVSResult", "/Result/OrderID", "/Result/TransRefNumber", "/Result/CardIDResult", "/Result/ReturnCode", "NULL", "NULL" };
            e = new string[4] { "ResponseFormat", "XML", "PaymentType", "CC" };
            f = 2;
            g = new string[7] { "0", "1", "2", "3", "9", "4", "NULL" };
            h = new string[1];
            i = new string[4] { "APPROVED", null, null, null };
            j = null;
            k = new string[2] { "", "A" };
        }
    }
    internal class PayFuseGateway : ibp41kt {
        public PayFuseGateway() {
            a = 27;
            b = "https://xmlic.payfuse.com:443";
            // Every slot of c is an empty string here, not the "NULL" text the other classes use
            // for unused positions.
            c = new string[28] { 
                "", "", "", "", "", "", "", "", "", "", 
                "", "", "", "", "", "", "", "", "", "", 
                "", "", "", "", "", "", "", "" };
            // Every d entry except index 8 is a deep slash path. Index 9 points under MessageList
            // rather than Transaction.
            d = new string[10] { "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/CardProcResp/CcErrCode", "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/CardProcResp/CcReturnMsg", "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/AuthCode", "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/CardProcResp/AvsRespCode", "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/Id", "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/CardProcResp/HostRefNum", "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/CardProcResp/Cvv2Resp", "/EngineDocList/EngineDoc/OrderFormDoc/Transaction/CardProcResp/ProcReturnCode", "NULL", "/EngineDocList/EngineDoc/MessageList/Message/Text" };
            // e is empty, so f is 0, which keeps the half-length rule.
            e = new string[0];
            f = 0;
            g = new string[7] { "Auth", "PreAuth", "PostAuth", "Credit", "Void", "NULL", "NULL" };
            h = new string[1];
            i = new string[4] { "1", "4", null, null };
            // j starts with 0 here rather than an empty string, and its last two digits run 3 then
            // 2.
            j = new string[4] { "0", "1", "3", "2" };
            k = new string[2] { "P", "Y" };
        }
    }
    internal class PayflowLinkGateway : ibp41kt {
        public PayflowLinkGateway() {
            a = 28;
            b = "https://payflowlink.paypal.com";
            c = new string[28] { 
                "EXPDATE", "NULL", "CARDNUM", "CSC", "ADDRESS", "CITY", "COUNTRY", "EMAIL", "FAX", "NULL", 
                "CUSTID", "NULL", "PHONE", "STATE", "ZIP", "INVOICE", "LOGIN", "PWD", "AMOUNT", "DESCRIPTION", 
                "TYPE", "NULL", "NULL", "NULL", "NAME", "NULL", "NULL", "NULL" };
            d = new string[10] { "RESULT", "RESPMSG", "AUTHCODE", "AVSDATA", "PNREF", "INVOICE", "CSCMATCH", "NULL", "NULL", "NULL" };
            // Six name/value pairs again, matching f = 6.
            e = new string[12] { "MFCIsapiCommand", "Orders", "ECHODATA", "True", "ORDERFORM", "False", "SHOWCONFIRM", "False", "METHOD", "CC", "PARTNER", "PayPal" };
            f = 6;
            // Only the first two slots of g carry text.
            g = new string[7] { "S", "A", "NULL", "NULL", "NULL", "NULL", "NULL" };
            h = new string[1];
            i = new string[4] { "0", null, null, null };
            j = null;
            k = null;
        }
    }
    internal class OrbitalGateway : ibp41kt {
        public OrbitalGateway() {
            a = 29;
            b = "https://orbital1.paymentech.net/authorize";
            c = new string[28] { 
                "Exp", "NULL", "AccountNum", "CardSecVal", "AVSaddress1", "AVScity", "AVScountryCode", "NULL", "NULL", "NULL", 
                "CustomerRefNum", "NULL", "AVSphoneNum", "AVSstate", "AVSzip", "OrderID", "MerchantID", "BIN", "Amount", "Comments", 
                "MessageType", "NULL", "TxRefNum", "CardSecValInd", "AVSname", "AuthCd", "PriorAuthID", "NULL" };
            // Each d path here includes a bracketed [1] step after Response.
            d = new string[10] { "/Response/[1]/ApprovalStatus", "/Response/[1]/RespMsg", "/Response/[1]/AuthCode", "/Response/[1]/HostAVSRespCode", "/Response/[1]/TxRefNum", "/Response/[1]/OrderID", "/Response/[1]/CVV2RespCode", "/Response/[1]/RespCode", "/Response/[1]/ProcStatus", "/Response/[1]/StatusMsg" };
            e = new string[0];
            f = 0;
            // g uses empty strings at indexes 2 and 4. These are distinct from the "NULL" text at
            // index 6.
            g = new string[7] { "AC", "A", "", "R", "", "FC", "NULL" };
            h = new string[1];
            i = new string[4] { "1", null, null, null };
            j = new string[4] { "", "1", "2", "9" };
            k = null;
        }
    }
    internal class LinkPointGateway : ibp41kt {
        public LinkPointGateway() {
            a = 30;
            // b is a host and port with no https scheme, unlike every other class.
            b = "secure.linkpt.net:1129";
            // Every c slot except index 21 holds the same filler text, so positions here carry no
            // distinct names.
            c = new string[28] { 
                "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", 
                "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", 
                "filler", "NULL", "filler", "filler", "filler", "filler", "filler", "filler" };
            // r_avs appears at indexes 3 and 6, and r_error at 1 and 9, so each of those pairs
            // shares one name.
            d = new string[10] { "r_approved", "r_error", "r_message", "r_avs", "r_ref", "r_ordernum", "r_avs", "r_score", "NULL", "r_error" };
            e = new string[0];
            f = 0;
            // POSTAUTH appears at both index 2 and index 5.
            g = new string[7] { "SALE", "PREAUTH", "POSTAUTH", "CREDIT", "VOID", "POSTAUTH", "NULL" };
            h = new string[1];
            i = new string[4] { "APPROVED", null, null, null };
            j = new string[4] { "", "provided", "illegible", "not_present" };
            k = new string[2] { "", "GOOD" };
        }
    }
    internal class MonerisGateway : ibp41kt {
        public MonerisGateway() {
            a = 31;
            b = "https://www3.moneris.com/HPPDP/index.php";
            // Index 20 of c is "NULL" here. Only this class and the next one leave that position
            // without a name.
            c = new string[28] { 
                "expMonth", "expYear", "cc_num", "cvd_value", "avs_street_number", "bill_city", "bill_country", "email", "bill_fax", "bill_first_name", 
                "cust_id", "bill_last_name", "bill_phone", "bill_state_or_province", "avs_zipcode", "order_id", "ps_store_id", "hpp_key", "charge_total", "note", 
                "NULL", "NULL", "NULL", "cvd_indicator", "NULL", "NULL", "NULL", "NULL" };
            d = new string[10] { "result", "message", "bank_approval_code", "avs_response_code", "bank_transaction_id", "response_order_id", "cvd_response_code", "response_code", "NULL", "NULL" };
            e = new string[0];
            f = 0;
            // Only index 0 of g is not "NULL", and it holds an empty string.
            g = new string[7] { "", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL" };
            h = new string[1];
            i = new string[4] { "1", null, null, null };
            j = new string[4] { "", "1", "2", "9" };
            k = null;
        }
    }
    internal class USightGateway : ibp41kt {
        public USightGateway() {
            a = 32;
            b = "https://gateway.usight.com/postauth.secure";
            c = new string[28] { 
                "GWCardExpMonth", "GWCardExpYear", "GWCardNumber", "CVV2", "GWBillingAddress", "GWBillingCity", "GWBillingCountry", "Email", "NULL", "GWBillingFirstName", 
                "NULL", "GWBillingLastName", "Phone", "GWBillingState", "GWBillingZip", "InvoiceNo", "GWUsername", "NULL", "GWAmount", "Description", 
                "NULL", "NULL", "NULL", "NULL", "GWNameOnCard", "NULL", "NULL", "NULL" };
            d = new string[10] { "ResponseCode", "ResponseMessage", "AuthCode", "AVSResponse", "TransactionID", "InvoiceNo", "CVV2Response", "NULL", "NULL", "NULL" };
            e = new string[0];
            f = 0;
            // g matches the previous class: an empty string at index 0 and "NULL" everywhere else.
            g = new string[7] { "", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL" };
            h = new string[1];
            i = new string[4] { "0", null, null, null };
            j = null;
            k = null;
        }
    }
    internal class FastTransactGateway : ibp41kt {
        public FastTransactGateway() {
            a = 33;
            b = "https://secure.fasttransact.com:1402/gw/sas/direct3.1";
            c = new string[28] { 
                "card_expire", "NULL", "card_number", "card_cvv2", "bill_street", "bill_city", "bill_country", "cust_email", "NULL", "bill_name1", 
                "NULL", "bill_name2", "cust_phone", "bill_state", "bill_zip", "purch_order", "account_id", "NULL", "amount", "description", 
                "tran_type", "NULL", "trans_id", "NULL", "NULL", "force_code", "orig_id", "NULL" };
            d = new string[10] { "status_code", "auth_msg", "auth_code", "avs_code", "trans_id", "NULL", "cvv2_code", "reason_code2", "NULL", "NULL" };
            // One pair in e, so f is 1.
            e = new string[2] { "pay_type", "C" };
            f = 1;
            g = new string[7] { "S", "A", "D", "R", "NULL", "C", "NULL" };
            h = new string[1];
            // i sets two leading values, 1 and T.
            i = new string[4] { "1", "T", null, null };
            j = null;
            k = null;
        }
    }
    internal class NetworkMerchantsGateway : ibp41kt {
        public NetworkMerchantsGateway() {
            a = 34;
            b = "https://secure.networkmerchants.com/gw/api/transact.php";
            c = new string[28] { 
                "ccexp", "NULL", "ccnumber", "cvv", "address1", "city", "country", "email", "fax", "firstname", 
                "NULL", "lastname", "phone", "state", "zip", "orderid", "username", "password", "amount", "orderdescription", 
                "type", "NULL", "NULL", "NULL", "NULL", "NULL", "transactionid", "NULL" };
            d = new string[10] { "response", "responsetext", "authcode", "avsresponse", "transactionid", "NULL", "cvvresponse", "NULL", "NULL", "NULL" };
            e = new string[0];
            f = 0;
            // g fills its first five slots with lowercase names and leaves the last two as "NULL".
            g = new string[7] { "sale", "auth", "capture", "refund", "void", "NULL", "NULL" };
            h = new string[1];
            i = new string[4] { "1", null, null, null };
            j = null;
            k = null;
        }
    }
    internal class OgoneGateway : ibp41kt {
        public OgoneGateway() {
            a = 35;
            b = "https://secure.ogone.com/ncol/test/orderdirect.asp";
            c = new string[28] { 
                "ED", "NULL", "CARDNO", "CVC", "OwnerAddress", "NULL", "NULL", "EMAIL", "NULL", "NULL", 
                "NULL", "NULL", "NULL", "NULL", "OwnerZip", "orderid", "PSPID", "PSWD", "amount", "COM", 
                "Operation", "NULL", "NULL", "NULL", "NULL", "NULL", "PAYID", "NULL" };
            // NCERRORPLUS appears at index 1 and again at index 9.
            d = new string[10] { "STATUS", "NCERRORPLUS", "ACCEPTANCE", "AAVCheck", "PAYID", "orderID", "CVCCheck", "NULL", "NCERROR", "NCERRORPLUS" };
            // Two pairs in e, matching f = 2.
            e = new string[4] { "Withroot", "true", "currency", "USD" };
            f = 2;
            g = new string[7] { "SAL", "RES", "NULL", "RFD", "NULL", "NULL", "NULL" };
            h = new string[1];
            // i sets 5 and 9 as its two leading values.
            i = new string[4] { "5", "9", null, null };
            j = null;
            k = null;
        }
    }
}
