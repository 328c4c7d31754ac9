// Gateway stand-in: a small local replacement for the payment gateway's customer profile XML API,
// written for this project so the ICharge program can run and be tested without the real gateway.
// Own code, written from the program's calls and the gateway's public XML schema and codes.
// Usage: Gateway.exe PORT   (listens on http://127.0.0.1:PORT/, any path; POST one XML request).
// It keeps customer profiles, payment profiles and transactions in memory and computes every answer
// from the requests: ids, masked cards, transaction states and amounts, card checks (Luhn, expiry,
// the stored card code), I00001/E000xx messages and a comma-separated directResponse.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;

namespace GatewayStandIn
{
    class PaymentProfile
    {
        public string Id, CardNumber, Expiry, CardCode;
        public Dictionary<string, string> BillTo = new Dictionary<string, string>();
    }

    class Profile
    {
        public string Id, MerchantCustomerId, Description, Email;
        public List<PaymentProfile> Payments = new List<PaymentProfile>();
    }

    class Transaction
    {
        public string Id, Type, State, ApprovalCode, ProfileId, PaymentId, Invoice, Description;
        public decimal Amount, Refunded;
    }

    /// <summary>The answer to one request: its messages and the elements after them.</summary>
    class Reply
    {
        public string Code, Text;
        public List<Tuple<string, object>> Elements = new List<Tuple<string, object>>();
        public Reply(string code, string text) { Code = code; Text = text; }
        public Reply Add(string name, object value) { Elements.Add(Tuple.Create(name, value)); return this; }
    }

    class Api
    {
        public const string Ns = "AnetApi/xml/v1/schema/AnetApiSchema.xsd";
        readonly Dictionary<string, Profile> profiles = new Dictionary<string, Profile>();
        readonly Dictionary<string, Transaction> transactions = new Dictionary<string, Transaction>();
        long nextProfile = 900000001, nextPayment = 800000001, nextTransaction = 60000000001;
        static readonly string[] Methods = {
            "createCustomerProfile", "createCustomerPaymentProfile", "getCustomerProfile",
            "getCustomerPaymentProfile", "updateCustomerProfile", "updateCustomerPaymentProfile",
            "deleteCustomerProfile", "validateCustomerPaymentProfile", "createCustomerProfileTransaction" };

        static Reply Ok() { return new Reply("I00001", "Successful."); }
        static Reply NotFound() { return new Reply("E00040", "The record cannot be found."); }

        static string Get(XmlNode node, params string[] path)
        {
            foreach (var name in path)
            {
                if (node == null) return null;
                node = node.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName == name && e.NamespaceURI == Ns);
            }
            return node?.InnerText;
        }

        static XmlElement Child(XmlNode node, string name)
        {
            return node?.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName == name && e.NamespaceURI == Ns);
        }

        /// <summary>Answers one request document with the reply document.</summary>
        public XmlDocument Handle(string body)
        {
            XmlDocument request = new XmlDocument { XmlResolver = null };
            try { request.LoadXml(body); }
            catch (XmlException) { return Write("ErrorResponse", new Reply("E00003", "An error occurred while parsing the XML request.")); }
            XmlElement root = request.DocumentElement;
            string method = root.LocalName.EndsWith("Request") ? root.LocalName.Substring(0, root.LocalName.Length - 7) : "";
            if (root.NamespaceURI != Ns || !Methods.Contains(method))
                return Write("ErrorResponse", new Reply("E00004", "The name of the requested API method is invalid."));
            Reply reply;
            if (string.IsNullOrEmpty(Get(root, "merchantAuthentication", "name")))
                reply = new Reply("E00006", "The API user name is invalid or not present.");
            else if (string.IsNullOrEmpty(Get(root, "merchantAuthentication", "transactionKey")))
                reply = new Reply("E00005", "The transaction key or API key is invalid or not present.");
            else
                reply = (Reply)GetType().GetMethod(method).Invoke(this, new object[] { root });
            return Write(method + "Response", reply);
        }

        static XmlDocument Write(string rootName, Reply reply)
        {
            var doc = new XmlDocument();
            XmlElement root = doc.CreateElement(rootName, Ns);
            doc.AppendChild(root);
            XmlElement messages = Append(root, "messages", null);
            Append(messages, "resultCode", reply.Code.StartsWith("I") ? "Ok" : "Error");
            XmlElement message = Append(messages, "message", null);
            Append(message, "code", reply.Code);
            Append(message, "text", reply.Text);
            foreach (var element in reply.Elements) AppendValue(root, element.Item1, element.Item2);
            return doc;
        }

        static XmlElement Append(XmlElement parent, string name, string text)
        {
            XmlElement e = parent.OwnerDocument.CreateElement(name, Ns);
            if (text != null) e.InnerText = text;
            parent.AppendChild(e);
            return e;
        }

        // A value is a string, a list of (name, value) pairs (a complex element) or a list of
        // such lists (a repeated element).
        static void AppendValue(XmlElement parent, string name, object value)
        {
            if (value == null) return;
            if (value is string) { Append(parent, name, (string)value); return; }
            if (value is List<List<Tuple<string, object>>>)
            {
                foreach (var item in (List<List<Tuple<string, object>>>)value) AppendValue(parent, name, item);
                return;
            }
            XmlElement e = Append(parent, name, null);
            foreach (var child in (List<Tuple<string, object>>)value) AppendValue(e, child.Item1, child.Item2);
        }

        static List<Tuple<string, object>> Fields(params object[] nameValues)
        {
            var list = new List<Tuple<string, object>>();
            for (int i = 0; i < nameValues.Length; i += 2) list.Add(Tuple.Create((string)nameValues[i], nameValues[i + 1]));
            return list;
        }

        // ---- card checks ------------------------------------------------------------------------

        static bool Luhn(string number)
        {
            if (number == null || number.Length < 13 || number.Length > 16 || !number.All(char.IsDigit)) return false;
            int sum = 0;
            for (int i = 0; i < number.Length; i++)
            {
                int d = number[number.Length - 1 - i] - '0';
                if (i % 2 == 1) { d *= 2; if (d > 9) d -= 9; }
                sum += d;
            }
            return sum % 10 == 0;
        }

        static bool ValidExpiry(string expiry)
        {
            DateTime month;
            return expiry != null && DateTime.TryParseExact(expiry, "yyyy-MM", CultureInfo.InvariantCulture, DateTimeStyles.None, out month);
        }

        /// <summary>Response code, reason code and text of a card that fails, or null.</summary>
        static string[] CardCheck(PaymentProfile card)
        {
            if (!Luhn(card.CardNumber)) return new[] { "3", "6", "The credit card number is invalid." };
            if (!ValidExpiry(card.Expiry)) return new[] { "3", "7", "Credit card expiration date is invalid." };
            DateTime month = DateTime.ParseExact(card.Expiry, "yyyy-MM", CultureInfo.InvariantCulture);
            if (month.AddMonths(1) <= DateTime.Today) return new[] { "3", "8", "The credit card has expired." };
            return null;
        }

        static string CardType(string number)
        {
            if (number.StartsWith("4")) return "Visa";
            if (number.StartsWith("34") || number.StartsWith("37")) return "American Express";
            if (number.StartsWith("6011") || number.StartsWith("65")) return "Discover";
            if (number.StartsWith("35")) return "JCB";
            if (number.StartsWith("36") || number.StartsWith("38") || number.StartsWith("30")) return "Diners Club";
            int two = number.Length >= 2 ? int.Parse(number.Substring(0, 2)) : 0;
            int four = number.Length >= 4 ? int.Parse(number.Substring(0, 4)) : 0;
            if ((two >= 51 && two <= 55) || (four >= 2221 && four <= 2720)) return "MasterCard";
            return "";
        }

        static string Masked(string number) { return "XXXX" + number.Substring(Math.Max(0, number.Length - 4)); }

        static string Avs(PaymentProfile card)
        {
            bool address = !string.IsNullOrWhiteSpace(card.BillTo.ContainsKey("address") ? card.BillTo["address"] : null);
            bool zip = !string.IsNullOrWhiteSpace(card.BillTo.ContainsKey("zip") ? card.BillTo["zip"] : null);
            return address && zip ? "Y" : zip ? "Z" : address ? "A" : "B";
        }

        static string Money(decimal amount) { return amount.ToString("0.00", CultureInfo.InvariantCulture); }

        /// <summary>
        /// The directResponse: 69 comma-separated fields. 0 response code, 2 reason code, 3 reason
        /// text, 4 approval code, 5 AVS, 6 transaction id, 7 invoice, 8 description, 9 amount,
        /// 10 method, 11 type, 12 customer id, 13-23 bill-to and email, 38 card code result,
        /// 50 masked card, 51 card type.
        /// </summary>
        string Direct(string[] result, string approval, string avs, string transId, Transaction t, string type,
                      Profile profile, PaymentProfile card, string cvv)
        {
            var f = new string[69];
            for (int i = 0; i < f.Length; i++) f[i] = "";
            f[0] = result[0]; f[1] = "1"; f[2] = result[1]; f[3] = result[2];
            f[4] = approval; f[5] = avs; f[6] = transId;
            f[7] = t?.Invoice ?? ""; f[8] = t?.Description ?? ""; f[9] = Money(t?.Amount ?? 0m);
            f[10] = "CC"; f[11] = type;
            if (profile != null) { f[12] = profile.MerchantCustomerId ?? ""; f[23] = profile.Email ?? ""; }
            if (card != null)
            {
                string[] keys = { "firstName", "lastName", "company", "address", "city", "state", "zip", "country", "phoneNumber", "faxNumber" };
                for (int i = 0; i < keys.Length; i++) f[13 + i] = card.BillTo.ContainsKey(keys[i]) ? card.BillTo[keys[i]] : "";
                f[50] = Masked(card.CardNumber); f[51] = CardType(card.CardNumber);
            }
            f[38] = cvv;
            return string.Join(",", f);
        }

        static readonly string[] Approved = { "1", "1", "This transaction has been approved." };

        string NewTransactionId() { return (nextTransaction++).ToString(); }

        static string ApprovalCode(string transId)
        {
            // Six characters computed from the transaction id.
            long n = long.Parse(transId) * 7919 % 2176782336;
            const string digits = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";
            var code = new StringBuilder();
            for (int i = 0; i < 6; i++) { code.Insert(0, digits[(int)(n % 36)]); n /= 36; }
            return code.ToString();
        }

        PaymentProfile Find(string profileId, string paymentId, out Profile profile)
        {
            profile = profileId != null && profiles.ContainsKey(profileId) ? profiles[profileId] : null;
            return profile?.Payments.FirstOrDefault(p => p.Id == paymentId);
        }

        // ---- profiles ---------------------------------------------------------------------------

        Reply SameProfileAs(Profile p, string except)
        {
            Profile same = profiles.Values.FirstOrDefault(o => o.Id != except && o.MerchantCustomerId == p.MerchantCustomerId
                                                           && o.Description == p.Description && o.Email == p.Email);
            return same == null ? null : new Reply("E00039", "A duplicate record with ID " + same.Id + " already exists.");
        }

        public Reply createCustomerProfile(XmlElement r)
        {
            var p = new Profile { MerchantCustomerId = Get(r, "profile", "merchantCustomerId"),
                                  Description = Get(r, "profile", "description"), Email = Get(r, "profile", "email") };
            if (string.IsNullOrEmpty(p.MerchantCustomerId) && string.IsNullOrEmpty(p.Description) && string.IsNullOrEmpty(p.Email))
                return new Reply("E00041", "One or more fields in the profile must contain a value.");
            Reply duplicate = SameProfileAs(p, null);
            if (duplicate != null) return duplicate;
            p.Id = (nextProfile++).ToString();
            profiles[p.Id] = p;
            return Ok().Add("customerProfileId", p.Id);
        }

        public Reply updateCustomerProfile(XmlElement r)
        {
            string id = Get(r, "profile", "customerProfileId");
            if (id == null || !profiles.ContainsKey(id)) return NotFound();
            var p = new Profile { MerchantCustomerId = Get(r, "profile", "merchantCustomerId"),
                                  Description = Get(r, "profile", "description"), Email = Get(r, "profile", "email") };
            Reply duplicate = SameProfileAs(p, id);
            if (duplicate != null) return duplicate;
            Profile stored = profiles[id];
            stored.MerchantCustomerId = p.MerchantCustomerId; stored.Description = p.Description; stored.Email = p.Email;
            return Ok();
        }

        public Reply deleteCustomerProfile(XmlElement r)
        {
            string id = Get(r, "customerProfileId");
            if (id == null || !profiles.Remove(id)) return NotFound();
            return Ok();
        }

        static List<Tuple<string, object>> MaskedPayment(PaymentProfile card)
        {
            var billTo = card.BillTo.Count == 0 ? null : card.BillTo.Select(kv => Tuple.Create(kv.Key, (object)kv.Value)).ToList();
            return Fields("billTo", billTo, "customerPaymentProfileId", card.Id,
                          "payment", Fields("creditCard", Fields("cardNumber", Masked(card.CardNumber), "expirationDate", "XXXX")));
        }

        public Reply getCustomerProfile(XmlElement r)
        {
            string id = Get(r, "customerProfileId");
            if (id == null || !profiles.ContainsKey(id)) return NotFound();
            Profile p = profiles[id];
            return Ok().Add("profile", Fields("merchantCustomerId", p.MerchantCustomerId, "description", p.Description,
                                              "email", p.Email, "customerProfileId", p.Id,
                                              "paymentProfiles", p.Payments.Select(MaskedPayment).ToList()));
        }

        public Reply getCustomerPaymentProfile(XmlElement r)
        {
            Profile p;
            PaymentProfile card = Find(Get(r, "customerProfileId"), Get(r, "customerPaymentProfileId"), out p);
            if (card == null) return NotFound();
            return Ok().Add("paymentProfile", MaskedPayment(card));
        }

        /// <summary>Reads a card element into card; masked values (XXXX...) keep what is stored.</summary>
        static Reply ReadCard(XmlElement creditCard, PaymentProfile card)
        {
            string number = Get(creditCard, "cardNumber"), expiry = Get(creditCard, "expirationDate"), code = Get(creditCard, "cardCode");
            if (number == null || !(number.StartsWith("XXXX") && card.CardNumber != null && Masked(card.CardNumber) == number))
            {
                if (number == null || number.Length < 13 || number.Length > 16 || !number.All(char.IsDigit))
                    return new Reply("E00013", "Card number is invalid.");
                card.CardNumber = number;
            }
            if (expiry == null || expiry != "XXXX")
            {
                if (!ValidExpiry(expiry)) return new Reply("E00013", "Expiration date is invalid.");
                card.Expiry = expiry;
            }
            if (!string.IsNullOrEmpty(code))
            {
                if (code.Length < 3 || code.Length > 4 || !code.All(char.IsDigit)) return new Reply("E00013", "Card code is invalid.");
                card.CardCode = code;
            }
            return null;
        }

        static void ReadBillTo(XmlElement billTo, PaymentProfile card)
        {
            if (billTo == null) return;
            card.BillTo.Clear();
            foreach (XmlElement e in billTo.ChildNodes.OfType<XmlElement>()) card.BillTo[e.LocalName] = e.InnerText;
        }

        public Reply createCustomerPaymentProfile(XmlElement r)
        {
            string id = Get(r, "customerProfileId");
            if (id == null || !profiles.ContainsKey(id)) return NotFound();
            Profile p = profiles[id];
            XmlElement paymentProfile = Child(r, "paymentProfile");
            XmlElement creditCard = Child(Child(paymentProfile, "payment"), "creditCard");
            if (creditCard == null) return new Reply("E00014", "Payment information is required.");
            var card = new PaymentProfile();
            Reply invalid = ReadCard(creditCard, card);
            if (invalid != null) return invalid;
            ReadBillTo(Child(paymentProfile, "billTo"), card);
            if (p.Payments.Any(o => o.CardNumber == card.CardNumber))
                return new Reply("E00039", "A duplicate customer payment profile already exists.");
            string mode = Get(r, "validationMode");
            string validation = null;
            if (mode == "testMode" || mode == "liveMode")
            {
                string[] failed = CardCheck(card);
                validation = Direct(failed ?? Approved, "", failed == null ? Avs(card) : "P", "0", null, "auth_only", p, card, "");
                if (failed != null) return new Reply("E00027", "The transaction was unsuccessful.").Add("validationDirectResponse", validation);
            }
            card.Id = (nextPayment++).ToString();
            p.Payments.Add(card);
            return Ok().Add("customerProfileId", p.Id).Add("customerPaymentProfileId", card.Id).Add("validationDirectResponse", validation);
        }

        public Reply updateCustomerPaymentProfile(XmlElement r)
        {
            XmlElement paymentProfile = Child(r, "paymentProfile");
            Profile p;
            PaymentProfile stored = Find(Get(r, "customerProfileId"), Get(paymentProfile, "customerPaymentProfileId"), out p);
            if (stored == null) return NotFound();
            var card = new PaymentProfile { CardNumber = stored.CardNumber, Expiry = stored.Expiry, CardCode = stored.CardCode };
            XmlElement creditCard = Child(Child(paymentProfile, "payment"), "creditCard");
            if (creditCard != null)
            {
                Reply invalid = ReadCard(creditCard, card);
                if (invalid != null) return invalid;
            }
            stored.CardNumber = card.CardNumber; stored.Expiry = card.Expiry; stored.CardCode = card.CardCode;
            ReadBillTo(Child(paymentProfile, "billTo"), stored);
            return Ok();
        }

        public Reply validateCustomerPaymentProfile(XmlElement r)
        {
            Profile p;
            PaymentProfile card = Find(Get(r, "customerProfileId"), Get(r, "customerPaymentProfileId"), out p);
            if (card == null) return NotFound();
            string mode = Get(r, "validationMode"), code = Get(r, "cardCode");
            if (mode != "testMode" && mode != "liveMode") return new Reply("E00013", "Validation mode is invalid.");
            string[] result = CardCheck(card) ?? Approved;
            string cvv = "";
            if (!string.IsNullOrEmpty(code))
            {
                cvv = card.CardCode == null ? "U" : code == card.CardCode ? "M" : "N";
                if (cvv == "N" && result == Approved) result = new[] { "2", "44", "This transaction has been declined." };
            }
            string transId = "0", approval = "";
            if (mode == "liveMode" && result == Approved)
            {
                // A live check authorises nothing and voids what it placed.
                transId = NewTransactionId();
                approval = ApprovalCode(transId);
                transactions[transId] = new Transaction { Id = transId, Type = "auth_only", State = "voided", ApprovalCode = approval,
                                                          ProfileId = p.Id, PaymentId = card.Id, Amount = 0m };
            }
            string direct = Direct(result, approval, result == Approved ? Avs(card) : "P", transId, null, "auth_only", p, card, cvv);
            return (result == Approved ? Ok() : new Reply("E00027", "The transaction was unsuccessful.")).Add("directResponse", direct);
        }

        // ---- transactions -----------------------------------------------------------------------

        public Reply createCustomerProfileTransaction(XmlElement r)
        {
            XmlElement item = Child(r, "transaction")?.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (item == null) return new Reply("E00014", "Transaction is required.");
            string kind = item.LocalName;
            decimal amount = 0m;
            string amountText = Get(item, "amount");
            if (kind != "profileTransVoid" && (amountText == null || !decimal.TryParse(amountText, NumberStyles.Number, CultureInfo.InvariantCulture, out amount) || amount <= 0m))
                return new Reply("E00013", "Amount is invalid.");
            string profileId = Get(item, "customerProfileId"), paymentId = Get(item, "customerPaymentProfileId"), transId = Get(item, "transId");
            switch (kind)
            {
                case "profileTransAuthOnly": return Charge(item, profileId, paymentId, amount, "auth_only", "authorised");
                case "profileTransAuthCapture": return Charge(item, profileId, paymentId, amount, "auth_capture", "captured");
                case "profileTransPriorAuthCapture": return FollowUp(profileId, paymentId, transId, amount, "prior_auth_capture");
                case "profileTransRefund": return FollowUp(profileId, paymentId, transId, amount, "credit");
                case "profileTransVoid": return FollowUp(profileId, paymentId, transId, 0m, "void");
            }
            return new Reply("E00003", "The element '" + kind + "' is not supported.");
        }

        static Reply Answer(string[] result, string direct)
        {
            return (result[0] == "1" ? Ok() : new Reply("E00027", "The transaction was unsuccessful.")).Add("directResponse", direct);
        }

        Reply Charge(XmlElement item, string profileId, string paymentId, decimal amount, string type, string state)
        {
            Profile p;
            PaymentProfile card = Find(profileId, paymentId, out p);
            if (card == null) return NotFound();
            var t = new Transaction { Type = type, State = state, ProfileId = p.Id, PaymentId = card.Id, Amount = amount,
                                      Invoice = Get(item, "order", "invoiceNumber"), Description = Get(item, "order", "description") };
            string[] failed = CardCheck(card);
            if (failed != null) return Answer(failed, Direct(failed, "", "P", "0", t, type, p, card, ""));
            t.Id = NewTransactionId();
            t.ApprovalCode = ApprovalCode(t.Id);
            transactions[t.Id] = t;
            return Answer(Approved, Direct(Approved, t.ApprovalCode, Avs(card), t.Id, t, type, p, card, ""));
        }

        /// <summary>Prior-auth capture, refund and void of an earlier transaction.</summary>
        Reply FollowUp(string profileId, string paymentId, string transId, decimal amount, string type)
        {
            Transaction t = transId != null && transactions.ContainsKey(transId) ? transactions[transId] : null;
            if (t != null && ((profileId != null && profileId != t.ProfileId) || (paymentId != null && paymentId != t.PaymentId)))
                return new Reply("E00051", "The original transaction was not issued for this payment profile.");
            Profile p = null;
            PaymentProfile card = t == null ? null : Find(t.ProfileId, t.PaymentId, out p);
            string[] result = Approved;
            if (t == null)
                result = type == "credit" ? new[] { "3", "54", "The referenced transaction does not meet the criteria for issuing a credit." }
                                          : new[] { "3", "16", "The transaction cannot be found." };
            else if (type == "void")
            {
                if (t.State == "voided") result = new[] { "1", "310", "This transaction has already been voided." };
                else if (t.State == "refunded" && t.Type != "credit") result = new[] { "3", "16", "The transaction cannot be found." };
                else t.State = "voided";
            }
            else if (type == "prior_auth_capture")
            {
                if (t.State == "captured" && t.Type == "auth_only") result = new[] { "3", "311", "This transaction has already been captured." };
                else if (t.State != "authorised") result = new[] { "3", "16", "The transaction cannot be found." };
                else if (amount > t.Amount) result = new[] { "3", "47", "The amount requested for settlement cannot be greater than the original amount authorized." };
                else { t.State = "captured"; t.Amount = amount; }
            }
            else
            {
                if (t.Type == "credit" || (t.State != "captured" && t.State != "refunded"))
                    result = new[] { "3", "54", "The referenced transaction does not meet the criteria for issuing a credit." };
                else if (amount > t.Amount - t.Refunded)
                    result = new[] { "3", "55", "The sum of credits against the referenced transaction would exceed original debit amount." };
            }
            if (result[0] != "1" || type != "credit")
            {
                string id = t == null ? (transId ?? "0") : t.Id;
                Transaction shown = t == null ? new Transaction { Amount = amount } : t;
                return Answer(result, Direct(result, result == Approved ? t.ApprovalCode : "", "P", id, shown, type, p, card, ""));
            }
            t.Refunded += amount;
            t.State = "refunded";
            var refund = new Transaction { Id = NewTransactionId(), Type = "credit", State = "refunded", ProfileId = t.ProfileId,
                                           PaymentId = t.PaymentId, Amount = amount, Invoice = t.Invoice, Description = t.Description };
            refund.ApprovalCode = ApprovalCode(refund.Id);
            transactions[refund.Id] = refund;
            return Answer(result, Direct(result, refund.ApprovalCode, "P", refund.Id, refund, type, p, card, ""));
        }
    }

    static class Program
    {
        static void Main(string[] args)
        {
            int port;
            if (args.Length < 1 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: Gateway PORT");
                Environment.Exit(2);
                return;
            }
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("gateway stand-in listening on http://127.0.0.1:" + port + "/");
            var api = new Api();
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                string body;
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8)) body = reader.ReadToEnd();
                XmlDocument reply = api.Handle(body);
                Console.WriteLine(reply.DocumentElement.LocalName + " " + reply.GetElementsByTagName("code", Api.Ns)[0].InnerText);
                byte[] bytes;
                using (var buffer = new MemoryStream())
                {
                    using (var writer = XmlWriter.Create(buffer, new XmlWriterSettings { Encoding = new UTF8Encoding(true) })) reply.Save(writer);
                    bytes = buffer.ToArray();
                }
                context.Response.ContentType = "text/xml; charset=utf-8";
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }
    }
}
